Imports System.IO

''' <summary>
''' Every member is Shared, so all state lives at class level and every open copy of the form shares
''' it; methods find the live form by its UID through SBOforms instead of holding a reference to it.
''' </summary>
Public Class frmPlanif

#Region "Déclaration des variables globales"

    ''' <summary>
    ''' Declared WithEvents so that Search_SelectCompleted runs when it raises SelectCompleted; the
    ''' handler sets it back to Nothing once the choice has been applied, which detaches it.
    ''' </summary>
    Private Shared WithEvents Search As IXVINOR_SBOClass.frmSelect
    ''' <summary>
    ''' Row of the gSeq data table that a pending export selection is written to; the handler resets
    ''' it to 0 after each selection.
    ''' </summary>
    Private Shared rowSearch As Integer
    Private Const FrmUID = "OPT1_PCRB"
    Private Shared iNoForm As Integer = 0
    ''' <summary>
    ''' Gate for FormResize: while this is False the layout pass returns at once, and it starts out
    ''' False.
    ''' </summary>
    Private Shared resizable As Boolean = False
    Private Shared waiter As New IXVINOR_Waiter.clsWaiter
    Private Shared B1CRBTools As New B1_CrystalBox_Tools.B1CrystalBox_Tools
    Private Shared writeInEditText As Boolean = False
    Public Shared loadForm As Boolean = False
    Private Shared cnxName As String = ""

    'Treeview en édition
    Private Shared currentExe As Boolean = False
    ' Grid node des arborescence
    Private Shared gTreeView As SAPbouiCOM.Grid = Nothing

    ''' <summary>
    ''' Element type that drives BlockVisible; each value plus one is the pane level shown, so Task
    ''' (0) gives pane 1 and Export (3) gives pane 4, and the order must be kept if values are
    ''' added.
    ''' </summary>
    Enum eTypeInPlanif
        Task = 0
        Planif
        File
        Export
    End Enum

#End Region

#Region "Déclaration des méthodes liées à la recherche de fichier, de run, de devbox"

    ' Un export a été sélectionné
    Private Shared Sub Search_SelectCompleted(ByVal ParentFormUid As String, ByVal Colselected As Collection) Handles Search.SelectCompleted

        ' Any failure is swallowed so the event never raises into the UI; because the cleanup
        ' below sits in the same Try, a failure before it leaves Search and rowSearch as they
        ' were.
        Try
            Dim pForm As SAPbouiCOM.Form = SBOforms.Item(ParentFormUid)
            'Récupération du code Export sélectionné
            If Colselected.Count = 1 Then
                ' Exactly one selection stores that code, index 1 being the first item of the
                ' 1-based Collection; zero or several selections fall to the Else and clear the
                ' cell, so the Name lookup that follows clears Name too.
                CType(pForm.Items.Item("gSeq").Specific, SAPbouiCOM.Grid).DataTable.SetValue("Export", rowSearch, Colselected.Item(1).ToString) 'Initialisation du champs Export dans le DBDatasource pour le Validate du champs

            Else
                CType(pForm.Items.Item("gSeq").Specific, SAPbouiCOM.Grid).DataTable.SetValue("Export", rowSearch, "") 'Remise à zero du champs Export dans le DBDatasource pour le Validate du champs
            End If

            'Remplissage du champs Export
            Sequence_ExportSelected(pForm, rowSearch)

            'Nettoyage
            Search = Nothing
            ' The reset pairs with clearing Search; 0 is itself a valid row index, so after the
            ' reset rowSearch does not mean that no row is pending.
            rowSearch = 0
        Catch ex As Exception
            'Ne pas faire d'erreur
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the Name column of gSeq in step with its Export column for row prow. With ExportCode
    ''' omitted, the code is read back from that row, which is how Search_SelectCompleted uses it;
    ''' passing an explicit empty string skips the grid read and just clears Name.
    ''' </summary>
    Private Shared Sub Sequence_ExportSelected(ByVal pForm As SAPbouiCOM.Form, ByVal prow As Integer, Optional ExportCode As String = Nothing)
        'Remplissage automatique du champ Name

        Dim rs As ADODB.Recordset

        If ExportCode Is Nothing Then
            ExportCode = CType(pForm.Items.Item("gSeq").Specific, SAPbouiCOM.Grid).DataTable.GetValue("Export", prow)
        End If

        ' An empty code never reaches the database; Name is cleared instead.
        If ExportCode <> "" Then
            ' The code is bound through the ? placeholder rather than concatenated into the SQL
            ' text, and the identifiers are double-quoted.
            Dim SQL As String = "SELECT e.""Name"" " & _
                                "FROM ""CRExports"" e " & _
                                "WHERE e.""Code"" = ?"
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams
            cmd.CommandText = SQL
            ' Input parameter of type adVarWChar, sized to the code's length, so a 6-character
            ' code gives size 6.
            cmd.Parameters.Append(cmd.CreateParameter("Code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, ExportCode.Length, ExportCode))
            rs = cmd.Execute()

            ' Name is read from the current record, the first row returned, and written into the
            ' same row prow.
            CType(pForm.Items.Item("gSeq").Specific, SAPbouiCOM.Grid).DataTable.SetValue("Name", prow, rs.Fields.Item("Name").Value.ToString())
            rs.Close()
            cmd.ActiveConnection = Nothing

        Else
            CType(pForm.Items.Item("gSeq").Specific, SAPbouiCOM.Grid).DataTable.SetValue("Name", prow, "")
        End If


    End Sub

    ''' <summary>
    ''' Walks the visual rows of a grouped grid and collapses groups using the marker in data-table
    ''' column 1. Rows for which GetDataTableRowIndex gives -1 have no data row and are skipped.
    ''' Marker 1 collapses the parent at once, marker 2 only when ECode is empty, and any other
    ''' marker only when PCode is empty, in which case the parent of the row two places above is
    ''' collapsed.
    ''' </summary>
    Private Shared Sub CollapseEmptyRows(ByRef pGrid As SAPbouiCOM.Grid)
        Dim i As Integer
        Dim dRow As Integer

        ' In a VB For loop the upper bound is evaluated once, so the number of rows visited is
        ' fixed before any collapse.
        For i = 0 To pGrid.Rows.Count - 1
            dRow = pGrid.GetDataTableRowIndex(i)

            If dRow <> -1 Then
                If pGrid.DataTable.GetValue(1, dRow) = "1" Then
                    pGrid.Rows.Collapse(pGrid.Rows.GetParent(i))
                ElseIf pGrid.DataTable.GetValue(1, dRow) = "2" Then
                    If pGrid.DataTable.GetValue("ECode", dRow) = "" Then
                        pGrid.Rows.Collapse(pGrid.Rows.GetParent(i))
                    End If
                Else
                    If pGrid.DataTable.GetValue("PCode", dRow) = "" Then
                        pGrid.Rows.Collapse(pGrid.Rows.GetParent(i - 2))
                    End If
                End If
            End If

        Next

    End Sub

#End Region

    ''' <summary>
    ''' Toggles the search and New buttons from the AddOrSrc user data source. Only the exact value
    ''' FIND counts as search mode; any other value, the empty one included, is handled as add mode.
    ''' </summary>
    Private Shared Sub EnableSearchOrAddMode(ByRef pForm As SAPbouiCOM.Form)
        'Fonction permettant de modifier l'affichage de certain bouton suivant le mode Add ou Select

        Dim strAddOrSrc As String = pForm.DataSources.UserDataSources.Item("AddOrSrc").ValueEx

        With pForm.Items
            ' In FIND mode a search button appears only when its ValidValues list has entries;
            ' AndAlso skips reading that list outside FIND, and ValidValues is reached late-bound
            ' through Specific.
            .Item("bSrcFile").Visible = (strAddOrSrc = "FIND") AndAlso (.Item("bSrcFile").Specific.ValidValues.count > 0)
            .Item("bSrcExp").Visible = (strAddOrSrc = "FIND") AndAlso (.Item("bSrcExp").Specific.ValidValues.count > 0)
            .Item("bSrcTask").Visible = (strAddOrSrc = "FIND") AndAlso (.Item("bSrcTask").Specific.ValidValues.count > 0)
            ' The four New buttons always take the opposite of FIND mode.
            .Item("bNewTask").Visible = Not (strAddOrSrc = "FIND")
            .Item("bFileNew").Visible = Not (strAddOrSrc = "FIND")
            .Item("bExportNew").Visible = Not (strAddOrSrc = "FIND")
            .Item("bPlanifNew").Visible = Not (strAddOrSrc = "FIND")
        End With

    End Sub

    ''' <summary>
    ''' Sets the title caption, the action buttons and the pane for the chosen element type. pNew
    ''' True disables Dup, Delete and Exe in every case. Buttons a case does not touch keep their
    ''' previous state: Planif and File leave bPlanifNew and bFileNew as they were.
    ''' </summary>
    Private Shared Sub BlockVisible(ByVal pFormUID As String, ByVal pType As eTypeInPlanif, Optional ByVal pNew As Boolean = False)

        Try
            Dim pForm As SAPbouiCOM.Form = SBOforms.Item(pFormUID)

            With pForm
                Select Case pType
                    Case eTypeInPlanif.Task
                        CType(.Items.Item("lTitle").Specific, SAPbouiCOM.StaticText).Caption = "Tâche"

                        ' For a task, bExportNew is disabled whatever pNew is.
                        .Items.Item("bExportNew").Enabled = False

                        ' For a task, the new-planif and new-file buttons also follow pNew: off
                        ' for a new task, on for an existing one.
                        If pNew Then
                            .Items.Item("bPlanifNew").Enabled = False
                            .Items.Item("bFileNew").Enabled = False
                            .Items.Item("bDup").Enabled = False
                            .Items.Item("bDelete").Enabled = False
                            .Items.Item("bExe").Enabled = False
                        Else
                            .Items.Item("bPlanifNew").Enabled = True
                            .Items.Item("bFileNew").Enabled = True
                            .Items.Item("bDup").Enabled = True
                            .Items.Item("bDelete").Enabled = True
                            .Items.Item("bExe").Enabled = True
                        End If


                        .PaneLevel = 1

                    Case eTypeInPlanif.Planif
                        CType(.Items.Item("lTitle").Specific, SAPbouiCOM.StaticText).Caption = "Planification"
                        .Items.Item("bExportNew").Enabled = False

                        If pNew Then
                            .Items.Item("bDup").Enabled = False
                            .Items.Item("bDelete").Enabled = False
                            .Items.Item("bExe").Enabled = False
                        Else
                            .Items.Item("bDup").Enabled = True
                            .Items.Item("bDelete").Enabled = True
                            .Items.Item("bExe").Enabled = True
                        End If


                        .PaneLevel = 2
                    Case eTypeInPlanif.File
                        CType(.Items.Item("lTitle").Specific, SAPbouiCOM.StaticText).Caption = "Fichier"
                        ' For a file, bExportNew follows pNew: off for a new file, on otherwise.
                        If pNew Then
                            .Items.Item("bExportNew").Enabled = False
                            .Items.Item("bDup").Enabled = False
                            .Items.Item("bDelete").Enabled = False
                            .Items.Item("bExe").Enabled = False
                        Else
                            .Items.Item("bExportNew").Enabled = True
                            .Items.Item("bDup").Enabled = True
                            .Items.Item("bDelete").Enabled = True
                            .Items.Item("bExe").Enabled = True
                        End If


                        .PaneLevel = 3
                    Case eTypeInPlanif.Export
                        CType(.Items.Item("lTitle").Specific, SAPbouiCOM.StaticText).Caption = "Export"
                        ' In the export case, planif and file creation are always disabled and
                        ' export creation is always enabled.
                        .Items.Item("bPlanifNew").Enabled = False
                        .Items.Item("bFileNew").Enabled = False
                        .Items.Item("bExportNew").Enabled = True

                        If pNew Then
                            .Items.Item("bDup").Enabled = False
                            .Items.Item("bDelete").Enabled = False
                            .Items.Item("bExe").Enabled = False
                        Else
                            .Items.Item("bDup").Enabled = True
                            .Items.Item("bDelete").Enabled = True
                            .Items.Item("bExe").Enabled = True
                        End If


                        ' Pane 4 is Export (3) plus one, the same offset every case here uses.
                        .PaneLevel = 4
                End Select

            End With

        Catch ex As Exception
            ' Rethrown with the method name prefixed to the message only; the inner exception is
            ' not attached.
            Throw New Exception("BlockVisible : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Applies execution mode type. It writes the type to rbExecMode first, then enables and
    ''' focuses the matching input. With pEditFields True it sets the enabled and visible states of
    ''' the other fields; with False it refreshes the cbUnitVal1 and cbEachMode lists through
    ''' B1CrystalBox_Tools instead. Types other than 1 and 2 only update the data source.
    ''' </summary>
    Private Shared Sub InitRbExecMode(ByVal pFormUID As String, ByVal type As Integer, ByVal pEditFields As Boolean)
        SBOforms.Item(pFormUID).DataSources.UserDataSources.Item("rbExecMode").ValueEx = type.ToString

        Dim oItems As SAPbouiCOM.Items = SBOforms.Item(pFormUID).Items

        Select Case type
            Case 1
                ' The field is enabled before Click, so the focus move lands on an editable field.
                oItems.Item("tValue1").Enabled = True
                oItems.Item("tValue1").Click()
                If pEditFields Then
                    oItems.Item("cbUnitVal1").Enabled = True
                    oItems.Item("cbEachMode").Enabled = False
                    oItems.Item("cbValue2").Enabled = False
                    oItems.Item("tValue2").Enabled = False
                    oItems.Item("tHour2").Enabled = False
                Else
                    B1_CrystalBox_Tools.B1CrystalBox_Tools.cbUnitValue1_DropDown(oItems.Item("cbUnitVal1").Specific, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.SBO)
                    B1_CrystalBox_Tools.B1CrystalBox_Tools.cbEachMode_DropDown(oItems.Item("cbEachMode").Specific, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.SBO)
                End If
                ' For type 1, the weekday checkboxes, rPlanif, tValue2 and cbValue2 are hidden
                ' only in edit mode.
                If pEditFields Then
                    oItems.Item("tValue2").Visible = False
                    oItems.Item("rPlanif").Visible = False
                    oItems.Item("cbLundi").Visible = False
                    oItems.Item("cbMardi").Visible = False
                    oItems.Item("cbMercredi").Visible = False
                    oItems.Item("cbJeudi").Visible = False
                    oItems.Item("cbVendredi").Visible = False
                    oItems.Item("cbSamedi").Visible = False
                    oItems.Item("cbDimanche").Visible = False
                    oItems.Item("cbValue2").Visible = False
                End If

            Case 2
                ' Type 2 mirrors type 1 on tHour2; in edit mode it enables the each-mode inputs
                ' and disables the value-1 pair.
                oItems.Item("tHour2").Enabled = True
                oItems.Item("tHour2").Click()
                If pEditFields Then
                    oItems.Item("tValue1").Enabled = False
                    oItems.Item("cbUnitVal1").Enabled = False
                    oItems.Item("cbEachMode").Enabled = True
                    oItems.Item("cbValue2").Enabled = True
                    oItems.Item("tValue2").Enabled = True
                    oItems.Item("tHour2").Enabled = True
                Else
                    B1_CrystalBox_Tools.B1CrystalBox_Tools.cbUnitValue1_DropDown(oItems.Item("cbUnitVal1").Specific, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.SBO)
                    B1_CrystalBox_Tools.B1CrystalBox_Tools.cbEachMode_DropDown(oItems.Item("cbEachMode").Specific, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.SBO)

                End If
                ' Whatever pEditFields is, type 2 clears tValue1 and selects the cbUnitVal1 entry
                ' whose value is -1, so no interval value carries over.
                CType(oItems.Item("tValue1").Specific, SAPbouiCOM.EditText).Value = ""
                CType(oItems.Item("cbUnitVal1").Specific, SAPbouiCOM.ComboBox).Select("-1", SAPbouiCOM.BoSearchKey.psk_ByValue)
        End Select

        oItems = Nothing

    End Sub

    ''' <summary>
    ''' Shows the inputs for each-mode type: 0 shows tValue2, 1 hides every option input, 2 shows
    ''' rPlanif and the seven weekday checkboxes, and 3 shows cbValue2. Item 24 is visible for 0, 2
    ''' and 3 and hidden for 1. Any other type changes nothing.
    ''' </summary>
    Private Shared Sub InitCbEachMode(ByVal pFormUID As String, ByVal type As Integer)
        Dim oItems As SAPbouiCOM.Items = SBOforms.Item(pFormUID).Items

        Select Case type
            Case 0 'Fois tous les
                oItems.Item("tValue2").Visible = True
                oItems.Item("rPlanif").Visible = False
                oItems.Item("cbLundi").Visible = False
                oItems.Item("cbMardi").Visible = False
                oItems.Item("cbMercredi").Visible = False
                oItems.Item("cbJeudi").Visible = False
                oItems.Item("cbVendredi").Visible = False
                oItems.Item("cbSamedi").Visible = False
                oItems.Item("cbDimanche").Visible = False
                oItems.Item("cbValue2").Visible = False
                oItems.Item("24").Visible = True
            Case 1 'Fois tous les jours
                oItems.Item("tValue2").Visible = False
                oItems.Item("rPlanif").Visible = False
                oItems.Item("cbLundi").Visible = False
                oItems.Item("cbMardi").Visible = False
                oItems.Item("cbMercredi").Visible = False
                oItems.Item("cbJeudi").Visible = False
                oItems.Item("cbVendredi").Visible = False
                oItems.Item("cbSamedi").Visible = False
                oItems.Item("cbDimanche").Visible = False
                oItems.Item("cbValue2").Visible = False
                oItems.Item("24").Visible = False
            Case 2 'Fois tous les jours de
                oItems.Item("tValue2").Visible = False
                oItems.Item("rPlanif").Visible = True
                oItems.Item("cbLundi").Visible = True
                oItems.Item("cbMardi").Visible = True
                oItems.Item("cbMercredi").Visible = True
                oItems.Item("cbJeudi").Visible = True
                oItems.Item("cbVendredi").Visible = True
                oItems.Item("cbSamedi").Visible = True
                oItems.Item("cbDimanche").Visible = True
                oItems.Item("cbValue2").Visible = False
                oItems.Item("24").Visible = True
            Case 3 'Heure
                oItems.Item("tValue2").Visible = False
                oItems.Item("rPlanif").Visible = False
                oItems.Item("cbLundi").Visible = False
                oItems.Item("cbMardi").Visible = False
                oItems.Item("cbMercredi").Visible = False
                oItems.Item("cbJeudi").Visible = False
                oItems.Item("cbVendredi").Visible = False
                oItems.Item("cbSamedi").Visible = False
                oItems.Item("cbDimanche").Visible = False
                ' cbValue2 is refilled from the current cbEachMode before it is made visible, so
                ' its list matches the selected mode.
                B1_CrystalBox_Tools.B1CrystalBox_Tools.cbValue2_DropDown(oItems.Item("cbValue2").Specific, oItems.Item("cbEachMode").Specific, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.SBO)
                oItems.Item("cbValue2").Visible = True
                oItems.Item("24").Visible = True
        End Select

        oItems = Nothing

    End Sub

    ''' <summary>
    ''' Validates the schedule input and returns a code: 0 when all checks pass, 1 for a bad hour, 2
    ''' when a sequence cell is empty. The hour is checked first, so a bad hour reports 1 even when
    ''' the sequence is also incomplete.
    ''' </summary>
    Private Shared Function ControlePlanif(ByRef form As SAPbouiCOM.Form) As Integer

        Try

            Dim txt As SAPbouiCOM.EditText = CType(form.Items.Item("tHour2").Specific, SAPbouiCOM.EditText)
            Dim Hour As String = txt.Value

            ' An empty hour is accepted, and so is any value that already contains a colon, with
            ' no further check.
            If Hour <> "" Then
                If Not Hour.Contains(":") Then
                    If Hour.Length = 4 Then
                        ' A four-character value gets a colon inserted after two characters and is
                        ' written back, so 0930 becomes 09:30; this rewrite stays even if the
                        ' sequence check then returns 2. Other lengths, such as 930, return 1.
                        txt.Value = Hour.Insert(2, ":")
                    Else
                        'Erreur saisie heure
                        Return 1
                    End If
                End If
            End If

            Dim grid1 As SAPbouiCOM.Grid = CType(form.Items.Item("gSeq").Specific, SAPbouiCOM.Grid)

            ' Every cell of every data-table row of gSeq must be non-empty, and one empty cell
            ' returns 2; a table with no rows passes.
            For i As Integer = 0 To grid1.DataTable.Rows.Count - 1

                For j As Integer = 0 To grid1.DataTable.Columns.Count - 1
                    If grid1.DataTable.GetValue(j, i) = "" Then
                        'Erreur saisie Sequence
                        Return 2
                    End If
                Next
            Next
            'tous les tests passés
            Return 0

        Catch ex As Exception
            ' Rethrown with only the method name prefixed to the message.
            Throw New Exception("ControlePlanif : " & ex.Message)
        End Try
    End Function

#Region "Chargement du formulaire et évènements"

    ''' <summary>
    ''' Opens the scheduler from its menu entry (named apart from the loadForm flag): loads frmPlanif.srf once, lays it out, fills the tree and
    ''' the execution mode lists, then shows it. A second call brings the open form forward.
    ''' </summary>
    Public Shared Sub OpenForm()
        Try
            SBOforms.Item(FrmUID).Select()
            Exit Sub
        Catch ex As Exception
            'Formulaire non ouvert
        End Try

        SBO_Application.LoadBatchActions(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "frmPlanif.srf")))
        Dim oForm As SAPbouiCOM.Form = SBOforms.Item(FrmUID)
        resizable = True
        FormResize(FrmUID)
        LoadTreeView(oForm)
        InitRbExecMode(FrmUID, 1, False)
        oForm.Visible = True
    End Sub

    ''' <summary>
    ''' Fills gTreeView from the params database, one row per planif (type 1), per file and export
    ''' (type 2) and per task with neither (type 0), then fills the search lists.
    ''' </summary>
    Private Shared Sub LoadTreeView(ByVal pForm As SAPbouiCOM.Form)
        Dim SQL As String = "SELECT t.""Name"", '1', p.""Name"", '', p.""Code"", '' FROM ""CRTasks"" t JOIN ""CRPlanifs"" p ON p.""Task"" = t.""Code"" " &
                            "UNION ALL SELECT t.""Name"", '2', f.""Name"", COALESCE(e.""Name"", ''), '', COALESCE(e.""Code"", '') FROM ""CRTasks"" t JOIN ""CRFiles"" f ON f.""Task"" = t.""Code"" LEFT JOIN ""CRExports"" e ON e.""File"" = f.""Code"" " &
                            "UNION ALL SELECT t.""Name"", '0', '', '', '', '' FROM ""CRTasks"" t WHERE NOT EXISTS (SELECT 1 FROM ""CRPlanifs"" p WHERE p.""Task"" = t.""Code"") AND NOT EXISTS (SELECT 1 FROM ""CRFiles"" f WHERE f.""Task"" = t.""Code"") " &
                            "ORDER BY 1, 2, 3, 4"
        Dim rs As ADODB.Recordset = OpenRecordset(SQL)

        gTreeView = CType(pForm.Items.Item("gTreeView").Specific, SAPbouiCOM.Grid)
        With gTreeView.DataTable
            Do While Not rs.EOF
                .Rows.Add()
                For j As Integer = 0 To .Columns.Count - 1
                    .SetValue(j, .Rows.Count - 1, rs.Fields.Item(j).Value.ToString())
                Next
                rs.MoveNext()
            Loop
        End With
        CollapseEmptyRows(gTreeView)

        FillSearchList(pForm.Items.Item("bSrcTask").Specific, "SELECT ""Code"", ""Name"" FROM ""CRTasks"" ORDER BY ""Name""")
        FillSearchList(pForm.Items.Item("bSrcFile").Specific, "SELECT ""Code"", ""Name"" FROM ""CRFiles"" ORDER BY ""Name""")
        FillSearchList(pForm.Items.Item("bSrcExp").Specific, "SELECT ""Code"", ""Name"" FROM ""CRExports"" ORDER BY ""Name""")
    End Sub

    Private Shared Sub FillSearchList(ByVal pCombo As Object, ByVal pSQL As String)
        Dim rs As ADODB.Recordset = OpenRecordset(pSQL)
        Do While Not rs.EOF
            pCombo.ValidValues.Add(rs.Fields.Item("Code").Value.ToString(), rs.Fields.Item("Name").Value.ToString())
            rs.MoveNext()
        Loop
    End Sub

    Private Shared Function OpenRecordset(ByVal pSQL As String) As ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams
        cmd.CommandText = pSQL
        Return cmd.Execute()
    End Function

    ''' <summary>
    ''' A click on a tree row: a level-1 group row is a task, a level-3 group row a planif or a file
    ''' (the type of the first leaf below), a leaf with an ECode an export.
    ''' </summary>
    Private Shared Sub TreeViewClick(ByVal pFormUID As String, ByVal pRow As Integer)
        Dim iLevel As Integer = 0
        Dim iParent As Integer = pRow
        Do While iParent <> -1
            iParent = gTreeView.Rows.GetParent(iParent)
            iLevel += 1
        Loop

        If gTreeView.Rows.IsLeaf(pRow) Then
            If gTreeView.DataTable.GetValue("ECode", gTreeView.GetDataTableRowIndex(pRow)) <> "" Then BlockVisible(pFormUID, eTypeInPlanif.Export)
        ElseIf iLevel = 1 Then
            BlockVisible(pFormUID, eTypeInPlanif.Task)
        ElseIf iLevel = 3 Then
            BlockVisible(pFormUID, CInt(gTreeView.DataTable.GetValue(1, gTreeView.GetDataTableRowIndex(pRow + 1))))
        End If
    End Sub

    ''' <summary>The scheduler's item events, routed by frmStart.</summary>
    Public Shared Sub ItemEvent(ByVal pFormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef pBubbleEvent As Boolean)
        Dim oForm As SAPbouiCOM.Form = SBOforms.Item(pFormUID)

        If pVal.BeforeAction Then
            If pVal.EventType = SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED AndAlso pVal.ItemUID = "bSave" Then
                Select Case ControlePlanif(oForm)
                    Case 1
                        SBO_Application.MessageBox("L'heure saisie est incorrecte.")
                        pBubbleEvent = False
                    Case 2
                        SBO_Application.MessageBox("La séquence est incomplète.")
                        pBubbleEvent = False
                End Select
            End If
            Exit Sub
        End If

        Select Case pVal.EventType
            Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                FormResize(pFormUID)
            Case SAPbouiCOM.BoEventTypes.et_CLICK
                If pVal.ItemUID = "gTreeView" AndAlso pVal.Row >= 0 Then TreeViewClick(pFormUID, pVal.Row)
            Case SAPbouiCOM.BoEventTypes.et_COMBO_SELECT
                If pVal.ItemUID = "cbEachMode" Then InitCbEachMode(pFormUID, CInt(CType(oForm.Items.Item("cbEachMode").Specific, SAPbouiCOM.ComboBox).Selected.Value))
            Case SAPbouiCOM.BoEventTypes.et_DOUBLE_CLICK
                If pVal.ItemUID = "gSeq" AndAlso pVal.ColUID = "Export" AndAlso pVal.Row >= 0 Then
                    rowSearch = pVal.Row
                    Search = New IXVINOR_SBOClass.frmSelect(pFormUID, OpenRecordset("SELECT ""Code"", ""Name"" FROM ""CRExports"" ORDER BY ""Code"""))
                End If
            Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                Select Case pVal.ItemUID
                    Case "bNewTask"
                        BlockVisible(pFormUID, eTypeInPlanif.Task, True)
                    Case "bPlanifNew"
                        BlockVisible(pFormUID, eTypeInPlanif.Planif, True)
                    Case "bFileNew"
                        BlockVisible(pFormUID, eTypeInPlanif.File, True)
                    Case "bExportNew"
                        BlockVisible(pFormUID, eTypeInPlanif.Export, True)
                    Case "rbInterval"
                        InitRbExecMode(pFormUID, 1, True)
                    Case "rbPlanif"
                        InitRbExecMode(pFormUID, 2, True)
                    Case "bAddSeq"
                        CType(oForm.Items.Item("gSeq").Specific, SAPbouiCOM.Grid).DataTable.Rows.Add()
                    Case "bParFic"
                        frmParcourirFichier.LoadForm(pFormUID)
                End Select
        End Select
    End Sub

    ''' <summary>The menu events, routed by frmStart: the scheduler's entry, and Find (1281) and Add (1282) on the scheduler.</summary>
    Public Shared Sub MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef pBubbleEvent As Boolean)
        If pVal.BeforeAction Then Exit Sub

        Select Case pVal.MenuUID
            Case FrmUID
                OpenForm()
            Case "1281", "1282"
                Dim oForm As SAPbouiCOM.Form = SBOforms.ActiveForm
                If oForm Is Nothing OrElse oForm.TypeEx <> FrmUID Then Exit Sub
                oForm.DataSources.UserDataSources.Item("AddOrSrc").ValueEx = If(pVal.MenuUID = "1281", "FIND", "ADD")
                EnableSearchOrAddMode(oForm)
        End Select
    End Sub

#End Region

#Region "Load and length form datas"

    ''' <summary>
    ''' Lays out the form from its client size: a left column holds the tree grid and a right column
    ''' holds the parameter frame with every pane's controls. Items of all panes are placed, whether
    ''' or not their pane is shown. Runs only while resizable is True.
    ''' </summary>
    Private Shared Sub FormResize(ByVal pformUID As String)
        If resizable = False Then Exit Sub
        Try
            ' Freezing stops redraws while dozens of items move; the Freeze(False) after the Try
            ' runs even when a step fails, because the Catch swallows the error.
            SBOforms.Item(pformUID).Freeze(True)
            With SBOforms.Item(pformUID)
                Dim iHeight As Integer = .ClientHeight
                Dim iWidth As Integer = .ClientWidth

                ' The two columns share the width left after 60 pixels of margins: ClientWidth
                ' 1000 gives (1000 - 60) / 2 = 470. CInt rounds halves to even, so 1001 gives
                ' 470.5, rounded to 470.
                Dim iColWidth2 As Integer = CInt((iWidth - 60) / 2)

                ' 110 pixels of height are reserved, so ClientHeight 600 gives 490 for the tree
                ' grid and 465 for rParams; widths shrink by 20 at each nesting level, 470 to 450
                ' to 430.
                Dim iHeigthFrame As Integer = iHeight - 110
                Dim iHeigthFrame2 As Integer = iHeigthFrame - 25 'rParams

                Dim iWidthFrame2 As Integer = iColWidth2 - 20 'rParams

                Dim iWidthFrame3 As Integer = iWidthFrame2 - 20 'gSeq

                'TreeView part
                .Items.Item("gTreeView").Width = iColWidth2
                .Items.Item("gTreeView").Height = iHeigthFrame
                ' Form settings are bound to gTreeView and enabled on every resize.
                .Settings.MatrixUID = "gTreeView"
                .Settings.Enabled = True
                ' Column 1 of the tree grid is pinned to 16 pixels each time.
                .Items.Item("gTreeView").Specific.Columns.Item(1).Width = 16

                'Tabs parts
                .Items.Item("rParams").Width = iColWidth2
                .Items.Item("rParams").Height = iHeigthFrame2
                ' rParams starts 40 pixels right of the column width, at 510 for a column of 470,
                ' so its right edge falls at 980, 20 short of a 1000-wide client.
                .Items.Item("rParams").Left = iColWidth2 + 40

                'Left title
                .Items.Item("lTitle").Left = iColWidth2 + 40
                'Bottom buttons
                .Items.Item("bSave").Left = .Items.Item("lTitle").Left
                ' Buttons are chained left to right from bSave, each 2 pixels after the previous
                ' one's right edge, and all four share a top 50 pixels above the client bottom.
                .Items.Item("bDup").Left = .Items.Item("bSave").Left + .Items.Item("bSave").Width + 2
                .Items.Item("bExe").Left = .Items.Item("bDup").Left + .Items.Item("bDup").Width + 2
                .Items.Item("bDelete").Left = .Items.Item("bExe").Left + .Items.Item("bExe").Width + 2
                .Items.Item("bSave").Top = iHeight - 50
                .Items.Item("bDup").Top = .Items.Item("bSave").Top
                .Items.Item("bExe").Top = .Items.Item("bSave").Top
                .Items.Item("bDelete").Top = .Items.Item("bSave").Top
                ' bDevelop and bReduire sit near the right of the left column: for a column of 470
                ' they land at 420 and 340.
                .Items.Item("bDevelop").Left = iColWidth2 + 20 - 70
                .Items.Item("bReduire").Left = iColWidth2 + 20 - 140 - 10
                .Items.Item("bReduire").Top = .Items.Item("bSave").Top
                .Items.Item("bDevelop").Top = .Items.Item("bSave").Top


                '***** TASK PART *****

                'Title part
                Dim lLeft As Integer = iColWidth2 + 40 + 10         'Init left point each label and value

                'Line 1
                .Items.Item("lFic").Left = lLeft
                ' Each value sits 15 pixels after its label's right edge; items are read back
                ' after being set, so the order of these assignments matters.
                .Items.Item("tFic").Left = .Items.Item("lFic").Left + .Items.Item("lFic").Width + 15
                .Items.Item("tFic").Width = iWidthFrame2 - 10 - 80 - 70
                ' bParFic and lLastExec are right-aligned 10 pixels inside the right edge of
                ' rParams.
                .Items.Item("bParFic").Left = .Items.Item("rParams").Left + .Items.Item("rParams").Width - .Items.Item("bParFic").Width - 10

                'Line 2
                .Items.Item("lTaskName").Left = lLeft
                .Items.Item("sTimeOut").Left = lLeft
                .Items.Item("tTaskName").Left = .Items.Item("lTaskName").Left + .Items.Item("lTaskName").Width + 15
                .Items.Item("tTimeOut").Left = .Items.Item("sTimeOut").Left + .Items.Item("sTimeOut").Width + 15

                'Line 3
                .Items.Item("lLastExec").Left = .Items.Item("rParams").Left + .Items.Item("rParams").Width - .Items.Item("lLastExec").Width - 10

                'Bottom frame part
                .Items.Item("gSeq").Width = iWidthFrame2               'Width
                ' gSeq gets the frame height less 300, and the add and remove sequence buttons go
                ' to gSeq.Top plus the same amount, on the grid's bottom edge: a frame of 465
                ' gives a 165-pixel grid.
                .Items.Item("gSeq").Height = iHeigthFrame2 - 200 - 100   'Height
                .Items.Item("gSeq").Left = lLeft                              'Left
                .Items.Item("bAddSeq").Top = .Items.Item("gSeq").Top + (iHeigthFrame2 - 300) 'Same target : top
                .Items.Item("bSupSeq").Top = .Items.Item("gSeq").Top + (iHeigthFrame2 - 300)
                ' The add and remove buttons sit 150 and 75 pixels left of 2 × column + 40, so 830
                ' and 905 for a column of 470.
                .Items.Item("bAddSeq").Left = (iColWidth2 * 2) + 40 - 150       'Left bAddSeq
                .Items.Item("bSupSeq").Left = (iColWidth2 * 2) + 40 - 75        'Left bSupSeq

                '***** PLANIF PART*****

                'Top part
                .Items.Item("cbSeq").Left = iColWidth2 + 40 + 20
                .Items.Item("rbInterval").Left = iColWidth2 + 40 + 20
                .Items.Item("rbPlanif").Left = iColWidth2 + 40 + 20

                'Bottom part (Schedule task)
                Dim iLeftTitleLabel As Integer = iColWidth2 + 40 + 40
                ' Schedule labels start 40 pixels into the right column and the first values start
                ' 180 pixels into it.
                Dim iLeftFirstValue As Integer = iColWidth2 + 40 + 180

                .Items.Item("lInterval").Left = iLeftTitleLabel
                .Items.Item("lEachMode").Left = iLeftTitleLabel

                .Items.Item("tValue1").Left = iLeftFirstValue
                .Items.Item("cbEachMode").Left = iLeftFirstValue

                .Items.Item("cbUnitVal1").Left = iLeftFirstValue + 20
                .Items.Item("26").Left = iLeftFirstValue + 110
                .Items.Item("tHour2").Left = iLeftFirstValue + 120

                '***** PLANIF ONLY PART*****

                'Bottom part (Scheduled build)
                .Items.Item("24").Left = iColWidth2 + 40 + 40

                .Items.Item("cbValue2").Left = iColWidth2 + 40 + 80
                .Items.Item("tValue2").Left = iColWidth2 + 40 + 80
                .Items.Item("rPlanif").Left = iColWidth2 + 40 + 80
                .Items.Item("cbLundi").Left = iColWidth2 + 40 + 85
                .Items.Item("cbJeudi").Left = iColWidth2 + 40 + 85
                .Items.Item("cbDimanche").Left = iColWidth2 + 40 + 85

                .Items.Item("cbMardi").Left = iColWidth2 + 40 + 145
                .Items.Item("cbVendredi").Left = iColWidth2 + 40 + 145

                .Items.Item("cbMercredi").Left = iColWidth2 + 40 + 215
                .Items.Item("cbSamedi").Left = iColWidth2 + 40 + 215
                ' rPlanif is widened to end 5 pixels past the right edge of cbMercredi, the
                ' weekday column furthest right at offset 215.
                .Items.Item("rPlanif").Width = .Items.Item("cbMercredi").Left - .Items.Item("rPlanif").Left + .Items.Item("cbMercredi").Width + 5

                '***** EXPORT PART *****

                'Top part
                .Items.Item("lExpName").Left = lLeft
                .Items.Item("tExpName").Left = .Items.Item("lExpName").Left + .Items.Item("lExpName").Width + 15
                ' tExpName stretches to 15 pixels before lCnxType, whose position is not changed
                ' here.
                .Items.Item("tExpName").Width = .Items.Item("lCnxType").Left - .Items.Item("tExpName").Left - 15
                .Items.Item("rExp").Width = iWidthFrame2
                .Items.Item("rExp").Height = iHeigthFrame2 - 70
                .Items.Item("rExp").Left = iColWidth2 + 40 + 10
                'Bottom part (Tabs)
                .Items.Item("fParamsRPT").Left = .Items.Item("lFic").Left
                ' Tabs are spaced a seventh of the frame width apart: 450 / 7 ≈ 64.3, so they
                ' start about 64, 129, 193, 257, 321 and 386 pixels after fParamsRPT, each
                ' fractional Left being converted to Integer on assignment.
                .Items.Item("fUsers").Left = (.Items.Item("fParamsRPT").Left + (iWidthFrame2 / 7))
                .Items.Item("fMails").Left = (.Items.Item("fParamsRPT").Left + ((iWidthFrame2 / 7) * 2))
                .Items.Item("fExport").Left = (.Items.Item("fParamsRPT").Left + ((iWidthFrame2 / 7) * 3))
                .Items.Item("fPrint").Left = (.Items.Item("fParamsRPT").Left + ((iWidthFrame2 / 7) * 4))
                .Items.Item("fAttchmnt").Left = (.Items.Item("fParamsRPT").Left + ((iWidthFrame2 / 7) * 5))
                .Items.Item("fPost").Left = (.Items.Item("fParamsRPT").Left + ((iWidthFrame2 / 7) * 6))

                'RPT part
                Dim lParamsRptWidth As Integer = iWidthFrame3
                Dim lPartLeft As Integer = lLeft + 10

                .Items.Item("cbIfRow").Left = lPartLeft

                .Items.Item("rParamsRPT").Width = lParamsRptWidth
                .Items.Item("rParamsRPT").Left = lPartLeft
                ' The RPT pane splits the inner height in half: (465 - 70) / 2 = 197.5, which the
                ' Integer property stores as 198 (halves go to even). The grid is 20 pixels
                ' shorter, and cbParamSQL and tParamSQL start below the half mark.
                .Items.Item("rParamsRPT").Height = (iHeigthFrame2 - 70) / 2

                .Items.Item("gParamsRPT").Width = lParamsRptWidth - 20
                .Items.Item("gParamsRPT").Left = lPartLeft + 10
                .Items.Item("gParamsRPT").Height = ((iHeigthFrame2 - 70) / 2) - 20

                .Items.Item("cbParamSQL").Left = lPartLeft
                .Items.Item("cbParamSQL").Top = .Items.Item("gParamsRPT").Top + ((iHeigthFrame2 - 70) / 2)


                .Items.Item("tParamSQL").Left = lPartLeft + 10
                .Items.Item("tParamSQL").Width = lParamsRptWidth - 10
                .Items.Item("tParamSQL").Top = .Items.Item("gParamsRPT").Top + ((iHeigthFrame2 - 70) / 2) + 20
                .Items.Item("tParamSQL").Height = ((iHeigthFrame2 - 70) / 2) - 60

                'Users part
                .Items.Item("gUsers").Width = lParamsRptWidth
                .Items.Item("gUsers").Left = lPartLeft
                .Items.Item("gUsers").Height = iHeigthFrame2 - 70 - 20

                'MAIL part
                .Items.Item("lExtMail").Left = lPartLeft

                .Items.Item("rExtMail").Width = lParamsRptWidth
                .Items.Item("rExtMail").Left = lPartLeft
                ' The mail frame takes four sevenths of the inner height, 395 / 7 × 4 ≈ 225.7, and
                ' its grid and SQL box split that in half.
                .Items.Item("rExtMail").Height = ((iHeigthFrame2 - 70) / 7) * 4

                .Items.Item("114").Left = lPartLeft + 10
                .Items.Item("bAddMail").Left = (.Items.Item("rExtMail").Left + .Items.Item("rExtMail").Width) - .Items.Item("bAddMail").Width - 10
                .Items.Item("tAddMail").Width = .Items.Item("bAddMail").Left - .Items.Item("tAddMail").Left - 15

                .Items.Item("gExtMail").Left = .Items.Item("114").Left
                .Items.Item("gExtMail").Width = lParamsRptWidth - 20
                .Items.Item("gExtMail").Height = (((iHeigthFrame2 - 70) / 7) * 4) / 2
                .Items.Item("cbEmailSQL").Top = (.Items.Item("rExtMail").Top + 25) + ((((iHeigthFrame2 - 70) / 7) * 4) / 2)
                .Items.Item("cbEmailSQL").Left = lPartLeft + 10
                .Items.Item("tEmailSQL").Top = (.Items.Item("rExtMail").Top + 40) + ((((iHeigthFrame2 - 70) / 7) * 4) / 2)
                .Items.Item("tEmailSQL").Left = lPartLeft + 10
                .Items.Item("tEmailSQL").Width = lParamsRptWidth - 20
                .Items.Item("tEmailSQL").Height = ((((iHeigthFrame2 - 70) / 7) * 4)) / 2 - 50

                ' MailTop is rExp's top plus 25 plus that four-sevenths height; the sender,
                ' subject, message label and message box are stacked from it at offsets 0, 15, 30
                ' and 45.
                Dim MailTop As Integer = CInt((.Items.Item("rExp").Top + 25) + ((iHeigthFrame2 - 70) / 7) * 4)
                .Items.Item("lMailSend").Top = MailTop
                .Items.Item("lMailSend").Left = lPartLeft
                .Items.Item("lMailSend").Width = 90
                .Items.Item("tMailSend").Top = MailTop
                .Items.Item("tMailSend").Left = .Items.Item("lMailSend").Left + .Items.Item("lMailSend").Width + 15
                .Items.Item("tMailSend").Width = lParamsRptWidth - .Items.Item("lMailSend").Width - 15

                .Items.Item("lSubject").Top = (MailTop + 15)
                .Items.Item("lSubject").Left = .Items.Item("lMailSend").Left
                .Items.Item("lSubject").Width = 50
                .Items.Item("tSubject").Top = .Items.Item("lSubject").Top
                .Items.Item("tSubject").Left = .Items.Item("lSubject").Left + .Items.Item("lSubject").Width + 15
                .Items.Item("tSubject").Width = lParamsRptWidth - .Items.Item("lSubject").Width - 15

                .Items.Item("lMessage").Top = MailTop + 30
                .Items.Item("lMessage").Left = .Items.Item("lMailSend").Left
                .Items.Item("cMailHTML").Top = MailTop + 30
                .Items.Item("cMailHTML").Left = iColWidth2 + lParamsRptWidth - 200
                .Items.Item("cMailHTML").Width = 90
                .Items.Item("cMailEHTML").Top = MailTop + 30
                .Items.Item("cMailEHTML").Left = iColWidth2 + lParamsRptWidth - 100

                .Items.Item("tMessage").Top = MailTop + 45
                .Items.Item("tMessage").Left = iColWidth2 + 40 + 20
                .Items.Item("tMessage").Width = lParamsRptWidth
                ' The message box takes 1.5 sevenths of the inner height, about 85 pixels for 395.
                .Items.Item("tMessage").Height = ((iHeigthFrame2 - 70) / 7) * 1.5

                'File part
                .Items.Item("rbPDF").Left = lPartLeft
                .Items.Item("rbWord").Left = .Items.Item("rbPDF").Left
                .Items.Item("rbExcel").Left = .Items.Item("rbPDF").Left
                .Items.Item("rbRTF").Left = .Items.Item("rbPDF").Left
                .Items.Item("rbHTML").Left = .Items.Item("rbPDF").Left
                .Items.Item("lPathFic").Left = .Items.Item("rbPDF").Left
                .Items.Item("tPathFic").Left = .Items.Item("lPathFic").Left + .Items.Item("lPathFic").Width + 15
                .Items.Item("bParPath").Top = .Items.Item("lPathFic").Top
                ' bParPath is placed flush against the right edge of tPathFic, on the same top as
                ' lPathFic.
                .Items.Item("bParPath").Left = .Items.Item("tPathFic").Left + .Items.Item("tPathFic").Width
                .Items.Item("lFicName").Left = .Items.Item("rbPDF").Left
                .Items.Item("tFicName").Left = .Items.Item("lFicName").Left + .Items.Item("lFicName").Width + 15


                .Items.Item("lRHTML").Left = .Items.Item("rbPDF").Left
                .Items.Item("rHTML").Left = .Items.Item("rbPDF").Left
                .Items.Item("rHTML").Width = lParamsRptWidth

                .Items.Item("lRefresh").Left = .Items.Item("rbPDF").Left + 10
                .Items.Item("tRefresh").Left = .Items.Item("lRefresh").Left + .Items.Item("lRefresh").Width + 15
                .Items.Item("lRefresh2").Left = .Items.Item("tRefresh").Left + .Items.Item("tRefresh").Width + 15
                .Items.Item("lURL").Left = .Items.Item("rbPDF").Left + 10
                .Items.Item("tURL").Left = .Items.Item("lURL").Left + .Items.Item("lURL").Width + 15

                'Print part
                .Items.Item("cbPrint").Left = lPartLeft
                .Items.Item("lPrinter").Left = .Items.Item("cbPrint").Left
                .Items.Item("cbPrinter").Left = .Items.Item("lPrinter").Left + .Items.Item("lPrinter").Width + 15
                .Items.Item("lNb").Left = .Items.Item("cbPrinter").Left + .Items.Item("cbPrinter").Width
                .Items.Item("tNb").Left = .Items.Item("lNb").Left + .Items.Item("lNb").Width
                .Items.Item("lNb2").Left = .Items.Item("tNb").Left + .Items.Item("tNb").Width

                'Attachment part
                .Items.Item("sAttManu").Left = lPartLeft
                ' The three attachment buttons share one Left, 5 pixels inside the right edge of
                ' rExp, and gAttchment fills the width up to 10 pixels before them.
                .Items.Item("bAttAdd").Left = (.Items.Item("rExp").Left + iWidthFrame2) - .Items.Item("bAttAdd").Width - 5
                .Items.Item("bAttDel").Left = .Items.Item("bAttAdd").Left
                .Items.Item("bAttLauch").Left = .Items.Item("bAttAdd").Left

                .Items.Item("gAttchment").Left = .Items.Item("sAttManu").Left
                .Items.Item("gAttchment").Width = (.Items.Item("bAttAdd").Left - .Items.Item("sAttManu").Left) - 10
                ' The grid takes 0.345 of rExp's height, 395 × 0.345 ≈ 136; the SQL checkbox,
                ' caption and label stack below it in this order, each reading the top of the item
                ' above.
                .Items.Item("gAttchment").Height = .Items.Item("rExp").Height * 0.345

                .Items.Item("cbAttSQL").Left = .Items.Item("sAttManu").Left
                .Items.Item("cbAttSQL").Top = .Items.Item("gAttchment").Top + .Items.Item("gAttchment").Height + 15

                .Items.Item("sCbAttSQL").Left = .Items.Item("sAttManu").Left + 20
                .Items.Item("sCbAttSQL").Top = .Items.Item("cbAttSQL").Top + .Items.Item("cbAttSQL").Height

                .Items.Item("sAttSQL").Top = .Items.Item("sCbAttSQL").Top + 20
                .Items.Item("sAttSQL").Left = lPartLeft

                .Items.Item("tbAttSQL").Top = .Items.Item("sAttSQL").Top + 20
                .Items.Item("tbAttSQL").Left = .Items.Item("sAttManu").Left
                .Items.Item("tbAttSQL").Width = iWidthFrame3
                ' tbAttSQL fills what is left down to 20 pixels above the bottom of rExp, so it
                ' must be placed after the items above it.
                .Items.Item("tbAttSQL").Height = (.Items.Item("rExp").Top + .Items.Item("rExp").Height) - .Items.Item("tbAttSQL").Top - 20


                'Post part
                .Items.Item("cbSuccScpt").Left = lPartLeft

                .Items.Item("tSuccScpt").Left = .Items.Item("cbSuccScpt").Left + 10
                .Items.Item("tSuccScpt").Width = lParamsRptWidth - 20
                ' The success and error script boxes each take half of the height less 80, minus
                ' 30: a frame of 465 gives 162.5, stored as 162.
                .Items.Item("tSuccScpt").Height = ((iHeigthFrame2 - 80) / 2) - 30

                ' The error script block starts half of the inner height below the top of rExp, so
                ' it pairs with the success block above it.
                .Items.Item("cbErrScpt").Top = CInt(.Items.Item("rExp").Top + ((iHeigthFrame2 - 70) / 2))
                .Items.Item("cbErrScpt").Left = lPartLeft
                .Items.Item("tErrScpt").Top = .Items.Item("cbErrScpt").Top + 20
                .Items.Item("tErrScpt").Left = .Items.Item("cbErrScpt").Left + 10
                .Items.Item("tErrScpt").Width = lParamsRptWidth - 20
                .Items.Item("tErrScpt").Height = ((iHeigthFrame2 - 80) / 2) - 30

                'Image part
                .Items.Item("2").Top = .Items.Item("bSave").Top
                .Items.Item("2").Left = (.Items.Item("rParams").Left + .Items.Item("rParams").Width) - .Items.Item("2").Width

            End With
        Catch ex As Exception

        End Try
        SBOforms.Item(pformUID).Freeze(False)
    End Sub

#End Region


End Class
