Namespace Global.B1_CrystalBox_Tools

    ''' <summary>
    ''' The add-on's tools: the params database connection, and the lists of the scheduler's combos.
    ''' </summary>
    Public Class B1CrystalBox_Tools

        ''' <summary>Which kind of form the combo to fill belongs to.</summary>
        Enum enFormManager
            SBO
        End Enum

        ''' <summary>The params database, opened when the add-on joins the host.</summary>
        Public Shared AdocnParams As ADODB.Connection

        ''' <summary>The interval units, after an empty entry of value -1.</summary>
        Public Shared Sub cbUnitValue1_DropDown(ByVal pCombo As SAPbouiCOM.ComboBox, ByVal pFormManager As enFormManager)
            FillCombo(pCombo, {"-1", "", "0", "Minute(s)", "1", "Heure(s)", "2", "Jour(s)"})
        End Sub

        ''' <summary>The four each-modes, 0 to 3.</summary>
        Public Shared Sub cbEachMode_DropDown(ByVal pCombo As SAPbouiCOM.ComboBox, ByVal pFormManager As enFormManager)
            FillCombo(pCombo, {"0", "Fois tous les", "1", "Fois tous les jours", "2", "Fois tous les jours de", "3", "Heure"})
        End Sub

        ''' <summary>The values of cbValue2 for the mode selected in pEachMode: the hours for mode 3 (Heure), none otherwise.</summary>
        Public Shared Sub cbValue2_DropDown(ByVal pCombo As SAPbouiCOM.ComboBox, ByVal pEachMode As SAPbouiCOM.ComboBox, ByVal pFormManager As enFormManager)
            Dim sValues As New List(Of String)
            If pEachMode.Selected IsNot Nothing AndAlso pEachMode.Selected.Value = "3" Then
                For i As Integer = 0 To 23
                    sValues.AddRange({i.ToString(), i.ToString("00") & ":00"})
                Next
            End If
            FillCombo(pCombo, sValues.ToArray())
        End Sub

        ''' <summary>Replaces the combo's entries with the value and description pairs of pValues.</summary>
        Private Shared Sub FillCombo(ByVal pCombo As SAPbouiCOM.ComboBox, ByVal pValues() As String)
            Do While pCombo.ValidValues.Count > 0
                pCombo.ValidValues.Remove(0, SAPbouiCOM.BoSearchKey.psk_Index)
            Loop
            For i As Integer = 0 To pValues.Length - 1 Step 2
                pCombo.ValidValues.Add(pValues(i), pValues(i + 1))
            Next
        End Sub

    End Class

End Namespace
