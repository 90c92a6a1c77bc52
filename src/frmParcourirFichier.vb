Option Explicit On

Imports SAPbouiCOM
Imports IXVINOR_ClassLib
Imports IXVINOR_SBOClass

Partial Public Class frmParcourirFichier
    Private Shared iNoForm As Integer = 0
    Private Shared resizable As Boolean = False
    ''' <summary>
    ''' Root folder of the report tree. Every folder and file lookup appends a relative subfolder to
    ''' it, and it is stripped from the chosen file path before that path is written back.
    ''' </summary>
    Private Shared sRootPath As String = ""

    ''' <summary>
    ''' Opens the dialog for the form pFormParentUID, whose tFic field receives the chosen file: loads
    ''' frmParcourirFichier.srf, takes the report root folder from App.config and fills both grids.
    ''' </summary>
    Public Shared Sub LoadForm(ByVal pFormParentUID As String)
        Dim oForm As SAPbouiCOM.Form

        SBO_Application.LoadBatchActions(System.IO.File.ReadAllText(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "frmParcourirFichier.srf")))
        oForm = SBOforms.Item("frmParcourirFichier")
        ' Visible first: the grids are filled through the active form.
        oForm.Visible = True
        sRootPath = ConfigurationManager.AppSettings("ReportRoot")
        oForm.DataSources.UserDataSources.Item("FormParent").ValueEx = pFormParentUID
        CType(oForm.Items.Item("cbFileType").Specific, SAPbouiCOM.ComboBox).Select("rpt", BoSearchKey.psk_ByValue)

        LoadGridFolders(oForm)
        LoadGridFiles(oForm)
        resizable = True
        FormResize(oForm.UniqueID)
    End Sub

    ''' <summary>
    ''' Runs after the UI API has handled an item event on this dialog: a click on a folder leaf or a
    ''' file type change shows the files of the selected folder, and a resize lays the dialog out again.
    ''' </summary>
    Public Shared Sub AfterItemEvent(ByVal pFormUID As String, ByRef pEvent As ItemEvent)
        Select Case pEvent.EventType
            Case SAPbouiCOM.BoEventTypes.et_CLICK
                If pEvent.ItemUID = "gDosList" AndAlso CType(SBOforms.Item(pFormUID).Items.Item("gDosList").Specific, SAPbouiCOM.Grid).Rows.IsLeaf(pEvent.Row) Then
                    LoadFilesInPath(GetSelectedFolder())
                End If
            Case SAPbouiCOM.BoEventTypes.et_COMBO_SELECT
                If pEvent.ItemUID = "cbFileType" Then LoadFilesInPath(GetSelectedFolder())
            Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                FormResize(pFormUID)
        End Select
    End Sub

    ''' <summary>
    ''' The folder of the leaf selected in gDosList below the root, as \A\B, or "" where none is.
    ''' </summary>
    Private Shared Function GetSelectedFolder() As String
        Dim oGrdDos As SAPbouiCOM.Grid = CType(SBOforms.ActiveForm.Items.Item("gDosList").Specific, SAPbouiCOM.Grid)
        Dim sFolder As String = ""

        If oGrdDos.Rows.SelectedRows.Count = 1 AndAlso oGrdDos.Rows.IsLeaf(oGrdDos.Rows.SelectedRows.Item(0)) Then
            Dim iRowData As Integer = oGrdDos.GetDataTableRowIndex(oGrdDos.Rows.SelectedRows.Item(0))
            For i As Integer = 0 To oGrdDos.DataTable.Columns.Count - 1
                If oGrdDos.DataTable.GetValue(i, iRowData) <> "" Then sFolder = sFolder & "\" & oGrdDos.DataTable.GetValue(i, iRowData)
            Next i
        End If
        Return sFolder
    End Function

    ''' <summary>
    ''' The full path of the file selected in gFicList, in the folder selected in gDosList (the root
    ''' where none is).
    ''' </summary>
    Private Shared Function GetPathSelectedFile() As String
        Dim oGrdFic As SAPbouiCOM.Grid = CType(SBOforms.ActiveForm.Items.Item("gFicList").Specific, SAPbouiCOM.Grid)

        Return sRootPath & GetSelectedFolder() & "\" & oGrdFic.DataTable.GetValue("Fichiers", oGrdFic.GetDataTableRowIndex(oGrdFic.Rows.SelectedRows.Item(0)))
    End Function

    ''' <summary>
    ''' Runs before the UI API handles an item event on this dialog, and setting pBubbleEvent to
    ''' False cancels the default handling. Items are looked up on the active form, so the dialog
    ''' must be active when events arrive.
    ''' </summary>
    Public Shared Sub BeforeItemEvent(ByVal pFormUID As String, ByRef pEvent As ItemEvent, ByRef pBubbleEvent As Boolean)
        Dim oForm, oFormFromFile As SAPbouiCOM.Form
        Dim i As Integer

        Try
            oForm = SBOforms.ActiveForm
            Select Case pEvent.EventType

                Case SAPbouiCOM.BoEventTypes.et_MATRIX_COLLAPSE_PRESSED
                    Select Case pEvent.ItemUID
                        Case "gDosList"
                            Dim oGridDos As SAPbouiCOM.Grid
                            oGridDos = CType(oForm.Items.Item(pEvent.ItemUID).Specific, SAPbouiCOM.Grid)

                            ' Only group rows can be expanded. If the first leaf below the group
                            ' is empty at the next level, the folder has no deeper subfolder, so
                            ' the expansion is cancelled and the blank leaf collapsed by
                            ' LoadGridFolders stays hidden.
                            If oGridDos.Rows.IsLeaf(pEvent.Row) = False Then
                                Dim sCol As String, iRowFirstChildren As Integer = -1
                                ' sCol must convert to an integer and is used as the clicked
                                ' level, so for level 2 the check below reads Col3.
                                sCol = Objets.StrOnlyNums(pEvent.ColUID, False, False)
                                For i = pEvent.Row + 1 To oGridDos.Rows.Count - 1
                                    If oGridDos.Rows.IsLeaf(i) = True Then
                                        iRowFirstChildren = i
                                        Exit For
                                    End If
                                Next i
                                Dim iRowData As Integer = oGridDos.GetDataTableRowIndex(iRowFirstChildren)
                                If oGridDos.DataTable.GetValue("Col" + (CInt(sCol) + 1).ToString, iRowData) = "" Then
                                    pBubbleEvent = False
                                End If
                            End If

                    End Select


                Case SAPbouiCOM.BoEventTypes.et_CLICK
                    Select Case pEvent.ItemUID
                        Case "gDosList", "gFicList"
                            ' Row -1 is not a data row, so the click is cancelled.
                            If pEvent.Row = -1 Then pBubbleEvent = False
                    End Select

                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                    Select Case pEvent.ItemUID
                        Case "bOuvrir"
                            Dim oGrdFicList As SAPbouiCOM.Grid

                            oGrdFicList = CType(oForm.Items.Item("gFicList").Specific, SAPbouiCOM.Grid)
                            ' The parent field is written only when exactly one file row is
                            ' selected, and the dialog closes either way.
                            If oGrdFicList.Rows.SelectedRows.Count = 1 Then
                                Dim sPathFile As String
                                sPathFile = GetPathSelectedFile()

                                ' FormParent holds the UID of the calling form, whose tFic field
                                ' receives the path.
                                oFormFromFile = SBOforms.Item(oForm.DataSources.UserDataSources.Item("FormParent").ValueEx)
                                ' Every occurrence of the root text is removed, then a leading
                                ' backslash is dropped. For example, root C:\Rep and file
                                ' C:\Rep\Sales\a.rpt give \Sales\a.rpt, then Sales\a.rpt.
                                sPathFile = sPathFile.Replace(sRootPath, "")
                                If sPathFile.StartsWith("\") Then sPathFile = Microsoft.VisualBasic.Right(sPathFile, sPathFile.Length() - 1)
                                ' frmPlanif.loadForm is True only while tFic is assigned.
                                frmPlanif.loadForm = True
                                CType(oFormFromFile.Items.Item("tFic").Specific, SAPbouiCOM.EditText).Value = sPathFile
                                frmPlanif.loadForm = False
                            End If

                            oForm.Close()

                        Case "bCancel"
                            oForm.Close()

                        ' Clearing the folder selection and reloading with no subfolder shows the
                        ' root folder's files again.
                        Case "bRootDos"
                            Dim oGrdDos As SAPbouiCOM.Grid

                            oGrdDos = CType(oForm.Items.Item("gDosList").Specific, SAPbouiCOM.Grid)
                            oGrdDos.Rows.SelectedRows.Clear()
                            LoadFilesInPath()
                    End Select

                Case SAPbouiCOM.BoEventTypes.et_FORM_CLOSE
                    SBOTools.FormSaveSettings(AppName, pFormUID, True, False, "")

            End Select

        Catch exc As Exception
            Throw New Exception("frmParcourirFichier.BeforeItemEvent : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds DT_0 so that each row is one leaf folder path, with one segment per column, shown
    ''' as a grouped tree. The depth is measured first because the columns Col1 to ColN must exist
    ''' before LoadFoldersInRootPath writes to them. The form is unfrozen on both success and
    ''' failure.
    ''' </summary>
    Private Shared Sub LoadGridFolders(ByRef pForm As SAPbouiCOM.Form)
        pForm.Freeze(True)

        Try
            Dim oDTDos As SAPbouiCOM.DataTable
            Dim oGrdDos As SAPbouiCOM.Grid

            Dim i, iNiv, iMaxNiv As Integer

            oDTDos = pForm.DataSources.DataTables.Item("DT_0")
            oDTDos.Clear()

            iNiv = 0
            iMaxNiv = 0
            ' For root\A\B and root\C the deepest leaf is two levels down, so iMaxNiv is 2. With
            ' no subfolders it stays 0, and a single column is still added.
            GetNiveauMaxDirectories("", iMaxNiv, iNiv)

            If iMaxNiv = 0 Then
                oDTDos.Columns.Add("Col1", BoFieldsType.ft_AlphaNumeric, 100)
            Else
                For i = 1 To iMaxNiv
                    oDTDos.Columns.Add("Col" + i.ToString, BoFieldsType.ft_AlphaNumeric, 100)
                Next i
            End If

            LoadFoldersInRootPath()

            oGrdDos = CType(pForm.Items.Item("gDosList").Specific, SAPbouiCOM.Grid)

            ' The first iMaxNiv - 1 columns become group levels and the last holds leaf names. For
            ' iMaxNiv 2, Col1 groups the rows and Col2 appears in the leaves.
            oGrdDos.CollapseLevel = CInt(IIf(iMaxNiv = 0, 0, iMaxNiv - 1))

            oGrdDos.Columns.Item("RowsHeader").Visible = False
            oGrdDos.AutoResizeColumns()

            Dim j As Integer
            ' Shallower leaves have empty trailing columns. For an empty level j, the row iMaxNiv
            ' - j + 1 above the leaf, which is the header of level j - 1, is collapsed. For C
            ' above, Col2 is empty, so the C header just above it is collapsed.
            For i = 0 To oGrdDos.Rows.Count - 1
                If oGrdDos.Rows.IsLeaf(i) = True Then
                    For j = 1 To iMaxNiv
                        If oGrdDos.DataTable.GetValue("Col" + j.ToString, oGrdDos.GetDataTableRowIndex(i)) = "" Then
                            oGrdDos.Rows.Collapse(i - (iMaxNiv - j) - 1)
                        End If
                    Next j
                End If
            Next i

            If iMaxNiv = 0 Then
                oGrdDos.Columns.Item("Col1").TitleObject.Caption = "Niv. 1"
            Else
                For i = 1 To iMaxNiv
                    oGrdDos.Columns.Item("Col" + i.ToString).TitleObject.Caption = "Niv. " + i.ToString
                Next i
            End If

            oGrdDos.SelectionMode = BoMatrixSelect.ms_Single
            pForm.Freeze(False)

        Catch exc As Exception
            pForm.Freeze(False)

            Throw New Exception("frmParcourirFichier.LoadGridFolders : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Recreates DT_1 with one Fichiers column, fills it with the matching root files, and makes
    ''' the grid read-only with single selection.
    ''' </summary>
    Private Shared Sub LoadGridFiles(ByRef pForm As SAPbouiCOM.Form)
        pForm.Freeze(True)

        Try
            Dim odtFic As SAPbouiCOM.DataTable = pForm.DataSources.DataTables.Item("DT_1")
            Dim ogrdFic As SAPbouiCOM.Grid

            odtFic.Clear()

            odtFic.Columns.Add("Fichiers", BoFieldsType.ft_AlphaNumeric, 255)

            LoadFilesInPath()

            ogrdFic = CType(pForm.Items.Item("gFicList").Specific, SAPbouiCOM.Grid)
            ogrdFic.Columns.Item("RowsHeader").Visible = False
            ogrdFic.Columns.Item("Fichiers").Editable = False
            ogrdFic.AutoResizeColumns()
            ogrdFic.SelectionMode = BoMatrixSelect.ms_Single
            pForm.Freeze(False)

        Catch exc As Exception
            pForm.Freeze(False)

            Throw New Exception("frmParcourirFichier.LoadGridFiles : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the tree depth first and adds one DT_0 row per folder that has no subfolders.
    ''' pSubDirectory is built as \A\B, and the empty first segment is skipped, so A goes to Col1
    ''' and B to Col2. Unreadable folders are skipped silently. A root without subfolders yields one
    ''' row with no values.
    ''' </summary>
    Private Shared Sub LoadFoldersInRootPath(Optional ByVal pSubDirectory As String = "")
        Try
            Dim sDirectories() As String = Nothing

            Try
                sDirectories = System.IO.Directory.GetDirectories((sRootPath & "\" & pSubDirectory).Replace("\"c, System.IO.Path.DirectorySeparatorChar))
            Catch exc As Exception
                Exit Sub
            End Try

            If sDirectories.Length() = 0 Then
                ' Writes through the active form, not a passed form.
                Dim oDTDos As SAPbouiCOM.DataTable = SBOforms.ActiveForm.DataSources.DataTables.Item("DT_0")
                Dim sArrayDir As String() = pSubDirectory.Split("\")
                oDTDos.Rows.Add()
                Dim i As Integer = 1
                For Each sLibelle As String In sArrayDir
                    If sLibelle <> "" Then
                        oDTDos.SetValue("Col" + i.ToString, oDTDos.Rows.Count - 1, sLibelle)
                        i = i + 1
                    End If
                Next sLibelle
            Else
                For Each sDir As String In sDirectories
                    LoadFoldersInRootPath(pSubDirectory & "\" & sDir.Split("\"c, "/"c)(sDir.Split("\"c, "/"c).Length() - 1))
                Next sDir
            End If
        Catch exc As Exception
            Throw New Exception("frmParcourirFichier.LoadFoldersInRootPath : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the depth of the deepest leaf folder in iNivMax. Each level passes iNiv + 1 as an
    ''' expression, so the caller's iNiv never changes, and unreadable folders are ignored.
    ''' </summary>
    Private Shared Sub GetNiveauMaxDirectories(ByVal pSubDirectory As String, ByRef iNivMax As Integer, ByRef iNiv As Integer)
        Dim sDirectories() As String = Nothing

        Try
            sDirectories = System.IO.Directory.GetDirectories((sRootPath + IIf(pSubDirectory = "", "", "\" & pSubDirectory)).Replace("\"c, System.IO.Path.DirectorySeparatorChar))
        Catch exc As Exception
            Exit Sub
        End Try

        If sDirectories.Length() = 0 Then
            If iNiv > iNivMax Then iNivMax = iNiv
        Else
            For Each sDir As String In sDirectories
                GetNiveauMaxDirectories(pSubDirectory & "\" & sDir.Split("\"c, "/"c)(sDir.Split("\"c, "/"c).Length() - 1), iNivMax, iNiv + 1)
            Next sDir
        End If
    End Sub

    ''' <summary>
    ''' Replaces the DT_1 rows with the files of root\pSubDirectory whose extension equals the
    ''' cbFileType value. Only rows are cleared, so the Fichiers column from LoadGridFiles must
    ''' already exist. Unlike the folder walk, a read failure is rethrown.
    ''' </summary>
    Private Shared Sub LoadFilesInPath(Optional ByVal pSubDirectory As String = "")
        Try
            Dim sFiles() As String, sFileType As String
            Dim odtFic As SAPbouiCOM.DataTable

            sFiles = System.IO.Directory.GetFiles((sRootPath & "\" & pSubDirectory).Replace("\"c, System.IO.Path.DirectorySeparatorChar))
            odtFic = SBOforms.ActiveForm.DataSources.DataTables.Item("DT_1")
            odtFic.Rows.Clear()

            sFileType = SBOforms.ActiveForm.DataSources.UserDataSources.Item("cbFileType").ValueEx

            For Each sFile As String In sFiles
                ' The text after the last dot is compared case-sensitively: a.rpt matches rpt but
                ' a.RPT does not, and a name without a dot is compared whole.
                If sFile.Split(New Char() {"."c})(sFile.Split(New Char() {"."c}).Length() - 1) = sFileType Then
                    odtFic.Rows.Add()
                    ' Only the part after the last separator is stored.
                    odtFic.SetValue("Fichiers", odtFic.Rows.Count - 1, sFile.Split(New Char() {"\"c, "/"c})(sFile.Split(New Char() {"\"c, "/"c}).Length() - 1))
                End If
            Next sFile

        Catch exc As Exception
            Throw New Exception("frmParcourirFichier.LoadFilesInPath : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lays out the dialog from its client size. The separator rTrait sits at 300/628 of the width,
    ''' the folder grid fills the space to its left and the file grid the space to its right, and
    ''' the type selector and buttons follow the bottom edge.
    ''' </summary>
    Private Shared Sub FormResize(ByVal pFormUID As String)
        If resizable = False Then Exit Sub

        Dim oForm As SAPbouiCOM.Form
        Dim iHeight, iWidth As Integer

        Const iPositionDragDrop As Double = (300 / 628)

        Try
            SBOforms.Item(pFormUID).Freeze(True)
            oForm = SBOforms.Item(pFormUID)
            iHeight = oForm.ClientHeight()
            iWidth = oForm.ClientWidth()

            With oForm.Items()
                ' For a client width of 628, iSplit is 300, so the folder grid is 280 wide and the
                ' file grid starts at 310 with a width of 308.
                Dim iSplit As Integer = CInt(iWidth * iPositionDragDrop)
                .Item("rTrait").Left = iSplit
                .Item("rTrait").Height = iHeight - 59

                .Item("gDosList").Width = iSplit - 20
                .Item("gDosList").Height = iHeight - 94
                CType(.Item("gDosList").Specific, SAPbouiCOM.Grid).AutoResizeColumns()

                .Item("4").Left = iSplit + 10
                .Item("gFicList").Left = .Item("4").Left
                .Item("gFicList").Width = iWidth - iSplit - 20
                .Item("gFicList").Height = iHeight - 74
                CType(.Item("gFicList").Specific, SAPbouiCOM.Grid).AutoResizeColumns()

                .Item("lType").Top = iHeight - 44
                .Item("cbFileType").Width = iWidth - 105 - 70 - 20
                .Item("cbFileType").Top = .Item("lType").Top
                .Item("bOuvrir").Left = iWidth - 70 - 10
                .Item("bOuvrir").Top = .Item("lType").Top
                .Item("bCancel").Left = iWidth - 70 - 10
                .Item("bCancel").Top = .Item("bOuvrir").Top + 15
            End With
        Catch
        End Try
        ' Layout errors are swallowed by the empty Catch, and the form is unfrozen afterwards in
        ' every case.
        SBOforms.Item(pFormUID).Freeze(False)
    End Sub

End Class
