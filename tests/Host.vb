
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Joins a new host application as the add-on does, and runs the user's actions on it.</summary>
Public Module Host

    Public Function Join() As SAPbouiCOM.Application
        Join = New SAPbouiCOM.Application
        frmStart.JoinApplication(Join)
    End Function

    ''' <summary>Replaces the params database's rows with the given INSERT statements.</summary>
    Public Sub SetData(ParamArray pInserts() As String)
        For Each sSQL As String In {"DELETE FROM ""CRExports""", "DELETE FROM ""CRFiles""", "DELETE FROM ""CRPlanifs""", "DELETE FROM ""CRTasks"""}.Concat(pInserts)
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams
            cmd.CommandText = sSQL
            cmd.Execute()
        Next
    End Sub

    ''' <summary>Carries out the actions, one a line, and returns what the host printed.</summary>
    Public Function Run(ByVal pApplication As SAPbouiCOM.Application, ParamArray pLines() As String) As String
        Dim oOut As TextWriter = Console.Out
        Dim oWriter As New StringWriter
        Console.SetOut(oWriter)
        Try
            For Each sLine As String In pLines
                pApplication.Act(sLine)
            Next
        Finally
            Console.SetOut(oOut)
        End Try
        Return oWriter.ToString()
    End Function

    Public Function Item(ByVal pApplication As SAPbouiCOM.Application, ByVal pFormUID As String, ByVal pItemUID As String) As SAPbouiCOM.Item
        Return pApplication.Forms.Item(pFormUID).Items.Item(pItemUID)
    End Function

End Module

Public Class StartTests

    <Fact>
    Public Sub MenuEntryOpensOneScheduler()
        Dim oApp As SAPbouiCOM.Application = Join()
        SetData()
        Dim sOut As String = Run(oApp, "menu OPT1_PCRB", "menu OPT1_PCRB", "show OPT1_PCRB")

        Assert.DoesNotContain("error:", sOut)
        Assert.StartsWith("form OPT1_PCRB ""Planification Crystal"" pane 1", sOut)
        Assert.Same(oApp.Forms.Item("OPT1_PCRB"), oApp.Forms.ActiveForm)
    End Sub

End Class
