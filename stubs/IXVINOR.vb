' Stand-in for the IXVINOR libraries (IXVINOR_ClassLib, IXVINOR_SBOClass, IXVINOR_Waiter), which can't be
' had here: only the members that the add-on calls, written from its calls.
Imports System.IO

Namespace IXVINOR_ClassLib
    Public Class Objets
        ''' <summary>The digits of pText; pDecimal keeps its decimal separators too, pNegative its minus signs.</summary>
        Public Shared Function StrOnlyNums(ByVal pText As String, ByVal pDecimal As Boolean, ByVal pNegative As Boolean) As String
            Return New String(pText.Where(Function(c) Char.IsDigit(c) OrElse (pDecimal AndAlso (c = "."c OrElse c = ","c)) OrElse (pNegative AndAlso c = "-"c)).ToArray())
        End Function
    End Class
End Namespace

Namespace IXVINOR_SBOClass
    Public Class SBOTools
        ''' <summary>
        ''' Writes the form's place and size (pSize) and pane (pPane) to the settings file of that application
        ''' and form, pSuffix added to its name, under the user's application data.
        ''' </summary>
        Public Shared Sub FormSaveSettings(ByVal pAppName As String, ByVal pFormUID As String, ByVal pSize As Boolean, ByVal pPane As Boolean, ByVal pSuffix As String)
            Dim oForm As SAPbouiCOM.Form = SAPbouiCOM.Application.Current.Forms.Item(pFormUID)
            Dim sFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), pAppName)
            Dim sLines As New List(Of String)
            If pSize Then sLines.AddRange({"Left=" & oForm.Left, "Top=" & oForm.Top, "Width=" & oForm.ClientWidth, "Height=" & oForm.ClientHeight})
            If pPane Then sLines.Add("Pane=" & oForm.PaneLevel)
            Directory.CreateDirectory(sFolder)
            File.WriteAllLines(Path.Combine(sFolder, pFormUID & pSuffix & ".settings"), sLines)
        End Sub
    End Class

    ''' <summary>
    ''' A host form listing the rows of pRows in a grid where several can be selected. OK (1) raises
    ''' SelectCompleted with the first cells of the selected rows, then closes; Cancel (2) closes.
    ''' </summary>
    Public Class frmSelect
        Public Event SelectCompleted(ByVal ParentFormUid As String, ByVal Colselected As Collection)
        Private Shared iNoForm As Integer = 0
        Private ReadOnly sParentFormUid As String
        Private ReadOnly oForm As SAPbouiCOM.Form
        Private WithEvents oApplication As SAPbouiCOM.Application

        Public Sub New(ByVal pParentFormUid As String, ByVal pRows As ADODB.Recordset)
            sParentFormUid = pParentFormUid
            oApplication = SAPbouiCOM.Application.Current
            iNoForm += 1
            oApplication.LoadBatchActions(String.Format("<form uid=""frmSelect{0}"" FormType=""frmSelect"" title=""Sélection"" client_width=""400"" client_height=""300""><items>" &
                "<item uid=""gSelect"" type=""128"" left=""5"" top=""5"" width=""390"" height=""260""><specific SelectionMode=""2""/></item>" &
                "<item uid=""1"" type=""4"" left=""5"" top=""270"" width=""65"" height=""19""><specific caption=""OK""/></item>" &
                "<item uid=""2"" type=""4"" left=""75"" top=""270"" width=""65"" height=""19""><specific caption=""Annuler""/></item></items></form>", iNoForm))
            oForm = oApplication.Forms.Item("frmSelect" & iNoForm)
            Dim oTable As SAPbouiCOM.DataTable = CType(oForm.Items.Item("gSelect").Specific, SAPbouiCOM.Grid).DataTable
            For i As Integer = 0 To pRows.Fields.Count - 1
                oTable.Columns.Add(pRows.Fields.Item(i).Name, SAPbouiCOM.BoFieldsType.ft_AlphaNumeric)
            Next
            Do While Not pRows.EOF
                oTable.Rows.Add()
                For i As Integer = 0 To pRows.Fields.Count - 1
                    oTable.SetValue(i, oTable.Rows.Count - 1, pRows.Fields.Item(i).Value.ToString())
                Next
                pRows.MoveNext()
            Loop
            oForm.Visible = True
        End Sub

        Private Sub oApplication_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean) Handles oApplication.ItemEvent
            If FormUID <> oForm.UniqueID OrElse pVal.BeforeAction OrElse pVal.EventType <> SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED Then Exit Sub
            If pVal.ItemUID = "1" Then
                Dim oGrid As SAPbouiCOM.Grid = CType(oForm.Items.Item("gSelect").Specific, SAPbouiCOM.Grid)
                Dim colSelected As New Collection
                For Each iRow As Integer In oGrid.Rows.SelectedRows
                    colSelected.Add(oGrid.DataTable.GetValue(0, oGrid.GetDataTableRowIndex(iRow)))
                Next
                RaiseEvent SelectCompleted(sParentFormUid, colSelected)
            End If
            If pVal.ItemUID = "1" OrElse pVal.ItemUID = "2" Then
                oForm.Close()
                oApplication = Nothing
            End If
        End Sub
    End Class
End Namespace

Namespace IXVINOR_Waiter
    ''' <summary>Nothing of it is called.</summary>
    Public Class clsWaiter
    End Class
End Namespace
