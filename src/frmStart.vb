''' <summary>
''' The add-on's main form: it connects to the host with the connection string given as first argument,
''' joins the application, stays hidden, and closes when the host shuts down, which ends the program.
''' </summary>
Public Class frmStart
    Inherits Form

    Private Sub frmStart_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            Dim oGuiApi As New SAPbouiCOM.SboGuiApi
            oGuiApi.Connect(If(My.Application.CommandLineArgs.Count > 0, My.Application.CommandLineArgs(0), ""))
            Dim oApplication As SAPbouiCOM.Application = oGuiApi.GetApplication()
            JoinApplication(oApplication)
            AddHandler oApplication.AppEvent, AddressOf SBO_Application_AppEvent
        Catch ex As Exception
            Console.Error.WriteLine("frmStart : " & ex.Message)
            Close()
        End Try
    End Sub

    Private Sub frmStart_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Hide()
    End Sub

    Private Sub SBO_Application_AppEvent(ByVal EventType As SAPbouiCOM.BoAppEventTypes)
        If EventType = SAPbouiCOM.BoAppEventTypes.aet_ShutDown Then BeginInvoke(New MethodInvoker(AddressOf Close))
    End Sub

    ''' <summary>
    ''' Joins the host's application: sets the host globals, opens the params database, adds the
    ''' scheduler's menu entry under the Modules menu and routes the host's events to the forms.
    ''' </summary>
    Public Shared Sub JoinApplication(ByVal pApplication As SAPbouiCOM.Application)
        SBO_Application = pApplication
        SBOforms = pApplication.Forms
        B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams = New ADODB.Connection
        B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams.Open(ConfigurationManager.ConnectionStrings("Params").ConnectionString)
        pApplication.Menus.Item("43520").SubMenus.Add("OPT1_PCRB", "Planification Crystal", SAPbouiCOM.BoMenuType.mt_STRING, 0)
        AddHandler pApplication.ItemEvent, AddressOf SBO_Application_ItemEvent
        AddHandler pApplication.MenuEvent, AddressOf frmPlanif.MenuEvent
    End Sub

    Private Shared Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        Select Case pVal.FormTypeEx
            Case "OPT1_PCRB"
                frmPlanif.ItemEvent(FormUID, pVal, BubbleEvent)
            Case "frmParcourirFichier"
                If pVal.BeforeAction Then
                    frmParcourirFichier.BeforeItemEvent(FormUID, pVal, BubbleEvent)
                Else
                    frmParcourirFichier.AfterItemEvent(FormUID, pVal)
                End If
        End Select
    End Sub

End Class
