''' <summary>
''' Mobile pager by date periods.
''' </summary>
Public Interface IDatePaginationMobile

    ''' <summary>
    ''' Interval and FirstStartDate are strings, so each implementation parses them itself; the
    ''' interface fixes no format for either.
    ''' </summary>
    Property Interval() As String
    Property FirstStartDate() As String

    Sub SetPeriodsShown(ByVal periodsShown As Integer)
    Sub ProcessNextPeriod()
    Sub ProcessNextPagePeriod(ByVal periodsShown As Integer)
    Sub ProcessPreviousPeriod()
    Sub ProcessPreviousPagePeriod(ByVal periodsShown As Integer)

End Interface
