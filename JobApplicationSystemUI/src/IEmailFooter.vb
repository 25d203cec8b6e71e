Public Interface IEmailFooter


    '<18596d0e-f0db-4e51-b499-397b6e4b91de>
    Property Visible() As Boolean


    '<35d2dfc4-b8f6-471f-ab5c-12ee569f99b1>
    ReadOnly Property Copyright() As System.Web.UI.WebControls.Literal

End Interface
