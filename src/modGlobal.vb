''' <summary>
''' The host globals: the application that frmStart joins, its open forms, and the add-on's name.
''' </summary>
Public Module modGlobal
    Public SBO_Application As SAPbouiCOM.Application
    Public SBOforms As SAPbouiCOM.Forms
    Public AppName As String = "B1CrystalBoxAddon"
End Module
