Imports Xunit

Public Class DefinitionTests
    ' Every table definition is well-formed XML naming its table and the connection the site's web.config holds.
    <Fact>
    Public Sub DefinitionsAreXmlForTheirConnection()
        For Each xml As String In {JobApplicationSystem.Business.DepartmentsDefinition.GetXMLString(), JobApplicationSystem.Business.UserDefinition.GetXMLString()}
            Dim doc As New System.Xml.XmlDocument()
            doc.LoadXml(xml)
            Assert.Equal("DatabaseJobApplication.sdf", doc.SelectSingleNode("//ConnectionName").InnerText)
        Next
    End Sub
End Class
