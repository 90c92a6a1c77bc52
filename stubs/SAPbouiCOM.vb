' Stand-in for the host client's UI API (SAPbouiCOM), which can't be had here. It keeps the host's
' forms, items, data sources and grids in memory without drawing them, reads the user's actions from
' standard input, one a line, and raises the host's events. Only the members that the add-on calls.
Imports System.Xml

Namespace SAPbouiCOM

    Public Enum BoEventTypes
        et_ITEM_PRESSED
        et_CLICK
        et_DOUBLE_CLICK
        et_MATRIX_COLLAPSE_PRESSED
        et_COMBO_SELECT
        et_VALIDATE
        et_FORM_RESIZE
        et_FORM_CLOSE
    End Enum

    Public Enum BoAppEventTypes
        aet_ShutDown
    End Enum

    Public Enum BoFieldsType
        ft_AlphaNumeric
    End Enum

    Public Enum BoMatrixSelect
        ms_None
        ms_Single
        ms_Auto
    End Enum

    Public Enum BoSearchKey
        psk_Index
        psk_ByValue
    End Enum

    Public Enum BoMenuType
        mt_STRING
    End Enum

    Public Class SboGuiApi
        Private sConnectionString As String = ""

        Public Sub Connect(ByVal ConnectionString As String)
            If ConnectionString = "" Then Throw New ArgumentException("Connect : empty connection string")
            sConnectionString = ConnectionString
        End Sub

        ''' <summary>The host's application; it reads the user's actions once the add-on listens to its AppEvent.</summary>
        Public Function GetApplication() As Application
            If sConnectionString = "" Then Throw New InvalidOperationException("GetApplication : not connected")
            Dim oApplication As New Application
            Dim oReader As New Threading.Thread(AddressOf oApplication.ReadActions) With {.IsBackground = True}
            oReader.Start()
            Return oApplication
        End Function
    End Class

    Public Class ItemEvent
        Public FormUID, FormTypeEx, ItemUID, ColUID As String
        Public Row As Integer
        Public EventType As BoEventTypes
        Public BeforeAction, ItemChanged As Boolean
    End Class

    Public Class MenuEvent
        Public MenuUID As String
        Public BeforeAction As Boolean
    End Class

    Public Class Application
        ''' <summary>The application last made, for the libraries that reach the host on their own.</summary>
        Friend Shared Current As Application
        Public ReadOnly Property Forms As New Forms
        Public ReadOnly Property Menus As New Menus(New Dictionary(Of String, MenuItem))
        Public Event ItemEvent(ByVal FormUID As String, ByRef pVal As ItemEvent, ByRef BubbleEvent As Boolean)
        Public Event MenuEvent(ByRef pVal As MenuEvent, ByRef BubbleEvent As Boolean)
        Public Event AppEvent(ByVal EventType As BoAppEventTypes)

        Public Sub New()
            ' Only these three menus exist in this stub, so any other host menu UID raises
            ' KeyNotFoundException, whereas the host has its full menu tree.
            Menus.Add("43520", "Modules", BoMenuType.mt_STRING, 0)
            Menus.Add("1281", "Rechercher", BoMenuType.mt_STRING, 0)
            Menus.Add("1282", "Créer", BoMenuType.mt_STRING, 0)
            Current = Me
        End Sub

        Public Sub MessageBox(ByVal Text As String)
            ' This stub only prints the text and returns nothing; the host shows a modal box and
            ' returns the number of the button pressed.
            Console.WriteLine("message: " & Text)
        End Sub

        ''' <summary>Adds the forms of a form definition (the subset of the host's form XML that the add-on's files use).</summary>
        Public Sub LoadBatchActions(ByRef XmlStr As String)
            Dim oXml As New XmlDocument
            oXml.LoadXml(XmlStr)
            For Each xForm As XmlElement In oXml.SelectNodes("//form")
                Forms.Add(New Form(Me, xForm))
            Next
        End Sub

        Friend Sub ReadActions()
            Do While AppEventEvent Is Nothing
                Threading.Thread.Sleep(50)
            Loop
            Dim sLine As String
            Do
                sLine = If(Console.ReadLine(), "quit")
                Act(sLine)
            Loop Until sLine.Trim() = "quit"
        End Sub

        ''' <summary>Carries out one user action, as read from standard input.</summary>
        Public Sub Act(ByVal Line As String)
            Dim sWords As String() = Line.Trim().Split(New Char() {" "c}, 4)
            Try
                Select Case sWords(0)
                    Case "quit"
                        RaiseEvent AppEvent(BoAppEventTypes.aet_ShutDown)
                    Case "menu"
                        Menus.Item(sWords(1))
                        Dim bBubble As Boolean = True
                        For Each bBefore As Boolean In {True, False}
                            Dim pVal As New MenuEvent With {.MenuUID = sWords(1), .BeforeAction = bBefore}
                            Try
                                RaiseEvent MenuEvent(pVal, bBubble)
                            Catch ex As Exception
                                Console.WriteLine("error: " & ex.Message)
                            End Try
                            If Not bBubble Then Exit For
                        Next
                    Case Else
                        Dim oForm As Form = Forms.Item(sWords(1))
                        Forms.Activate(oForm)
                        Dim oSpecific As Object = If(sWords.Length > 2 AndAlso sWords(0) <> "resize", oForm.Items.Item(sWords(2)).Specific, Nothing)
                        Select Case sWords(0)
                            Case "press"
                                RaiseItemEvent(oForm, BoEventTypes.et_ITEM_PRESSED, sWords(2))
                            Case "click"
                                Dim iRow As Integer = If(sWords.Length > 3, CInt(sWords(3)), -1)
                                RaiseItemEvent(oForm, BoEventTypes.et_CLICK, sWords(2), iRow, "", Sub() If TypeOf oSpecific Is Grid AndAlso iRow >= 0 Then oSpecific.Rows.SelectedRows.Add(iRow, oSpecific.SelectionMode = BoMatrixSelect.ms_Auto))
                            Case "dblclick"
                                Dim sRowCol As String() = sWords(3).Split(" "c)
                                RaiseItemEvent(oForm, BoEventTypes.et_DOUBLE_CLICK, sWords(2), CInt(sRowCol(0)), sRowCol(1))
                            Case "expand"
                                Dim oGrid As Grid = oSpecific
                                Dim iRow As Integer = CInt(sWords(3))
                                RaiseItemEvent(oForm, BoEventTypes.et_MATRIX_COLLAPSE_PRESSED, sWords(2), iRow, oGrid.DataTable.Names(oGrid.Layout()(iRow)(0) - 1), Sub() oGrid.Rows.Toggle(iRow))
                            Case "select"
                                RaiseItemEvent(oForm, BoEventTypes.et_COMBO_SELECT, sWords(2), -1, "", Sub() oSpecific.Select(sWords(3), BoSearchKey.psk_ByValue))
                            Case "type"
                                oSpecific.Value = If(sWords.Length > 3, sWords(3), "")
                                RaiseItemEvent(oForm, BoEventTypes.et_VALIDATE, sWords(2))
                            Case "resize"
                                oForm.ClientWidth = CInt(sWords(2))
                                oForm.ClientHeight = CInt(sWords(3))
                                RaiseItemEvent(oForm, BoEventTypes.et_FORM_RESIZE, "")
                            Case "close"
                                oForm.Close()
                            Case "show"
                                oForm.Show()
                            Case Else
                                Throw New ArgumentException("unknown action " & sWords(0))
                        End Select
                End Select
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
            End Try
        End Sub

        ''' <summary>Raises an item event before the action, does the host's default while BubbleEvent stays True, then raises it after.</summary>
        Friend Sub RaiseItemEvent(ByVal oForm As Form, ByVal EventType As BoEventTypes, ByVal ItemUID As String, Optional ByVal Row As Integer = -1, Optional ByVal ColUID As String = "", Optional ByVal DefaultAction As Action = Nothing)
            Dim bBubble As Boolean = True
            For Each bBefore As Boolean In {True, False}
                ' ItemChanged is True for every validate here, even when the typed value is the
                ' same as before; the host sets it only when the item's value changed.
                Dim pVal As New ItemEvent With {.FormUID = oForm.UniqueID, .FormTypeEx = oForm.TypeEx, .ItemUID = ItemUID, .ColUID = ColUID, .Row = Row,
                                                .EventType = EventType, .BeforeAction = bBefore, .ItemChanged = (EventType = BoEventTypes.et_VALIDATE)}
                Try
                    RaiseEvent ItemEvent(oForm.UniqueID, pVal, bBubble)
                Catch ex As Exception
                    Console.WriteLine("error: " & ex.Message)
                End Try
                If Not bBubble Then Exit For
                If bBefore AndAlso DefaultAction IsNot Nothing Then DefaultAction()
            Next
        End Sub
    End Class

    Public Class Keyed(Of T)
        Friend ReadOnly oItems As New Dictionary(Of String, T)

        Public Function Item(ByVal Index As Object) As T
            If TypeOf Index Is String Then
                If Not oItems.ContainsKey(Index) Then Throw New KeyNotFoundException("Item " & Index & " not found")
                Return oItems(Index)
            End If
            Return oItems.Values.ElementAt(Index)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return oItems.Count
            End Get
        End Property
    End Class

    Public Class Items
        Inherits Keyed(Of Item)
    End Class

    Public Class Forms
        ''' <summary>The open forms, the one last made active at the end.</summary>
        Private ReadOnly oForms As New List(Of Form)

        ''' <summary>
        ''' Only a UID finds a form here; the host's Forms.Item also takes a form's position.
        ''' </summary>
        Public Function Item(ByVal Index As String) As Form
            Item = oForms.Find(Function(f) f.UniqueID = Index)
            If Item Is Nothing Then Throw New KeyNotFoundException("Form " & Index & " not found")
        End Function

        Public ReadOnly Property ActiveForm As Form
            Get
                Return oForms.LastOrDefault(Function(f) f.Visible)
            End Get
        End Property

        Friend Sub Add(ByVal oForm As Form)
            If oForms.Exists(Function(f) f.UniqueID = oForm.UniqueID) Then Throw New ArgumentException("Form " & oForm.UniqueID & " already exists")
            oForms.Insert(0, oForm)
            If oForm.Visible Then Activate(oForm)
        End Sub

        Friend Sub Activate(ByVal oForm As Form)
            oForms.Remove(oForm)
            oForms.Add(oForm)
        End Sub

        Friend Sub Remove(ByVal oForm As Form)
            oForms.Remove(oForm)
        End Sub
    End Class

    Public Class Menus
        Private ReadOnly oAll As Dictionary(Of String, MenuItem)

        Friend Sub New(ByVal oAll As Dictionary(Of String, MenuItem))
            Me.oAll = oAll
        End Sub

        ''' <summary>Any menu of the host, at whatever depth.</summary>
        Public Function Item(ByVal Index As String) As MenuItem
            If Not oAll.ContainsKey(Index) Then Throw New KeyNotFoundException("Menu " & Index & " not found")
            Return oAll(Index)
        End Function

        ''' <summary>
        ''' Type and Position are ignored here and the entry is kept by UID only, whereas the host
        ''' places it at Position under its parent menu.
        ''' </summary>
        Public Function Add(ByVal UniqueID As String, ByVal [String] As String, ByVal Type As BoMenuType, ByVal Position As Integer) As MenuItem
            Dim oMenu As New MenuItem With {.UID = UniqueID, .String = [String], .SubMenus = New Menus(oAll)}
            oAll.Add(UniqueID, oMenu)
            Return oMenu
        End Function
    End Class

    Public Class MenuItem
        Public Property UID As String
        Public Property [String] As String
        Public Property SubMenus As Menus
    End Class

    Public Class FormSettings
        Public Property MatrixUID As String
        Public Property Enabled As Boolean
    End Class

    Public Class DataSources
        Public ReadOnly Property UserDataSources As New Keyed(Of UserDataSource)
        Public ReadOnly Property DataTables As New Keyed(Of DataTable)
    End Class

    Public Class UserDataSource
        Public Property ValueEx As String = ""
    End Class

    Public Class Form
        Private ReadOnly oApplication As Application
        Private bVisible As Boolean
        Public Property UniqueID As String
        Public Property TypeEx As String
        Public Property Title As String
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property ClientWidth As Integer
        Public Property ClientHeight As Integer
        Public Property PaneLevel As Integer
        Public ReadOnly Property Items As New Items
        Public ReadOnly Property DataSources As New DataSources
        Public ReadOnly Property Settings As New FormSettings

        Friend Sub New(ByVal oApplication As Application, ByVal x As XmlElement)
            Me.oApplication = oApplication
            UniqueID = x.GetAttribute("uid")
            TypeEx = x.GetAttribute("FormType")
            Title = x.GetAttribute("title")
            Left = Val(x.GetAttribute("left"))
            Top = Val(x.GetAttribute("top"))
            ClientWidth = Val(x.GetAttribute("client_width"))
            ClientHeight = Val(x.GetAttribute("client_height"))
            PaneLevel = Val(x.GetAttribute("pane"))
            For Each xSource As XmlElement In x.SelectNodes(".//userdatasources//datasource")
                DataSources.UserDataSources.oItems.Add(xSource.GetAttribute("uid"), New UserDataSource)
            Next
            For Each xTable As XmlElement In x.SelectNodes(".//DataTables/DataTable")
                Dim oTable As New DataTable
                For Each xColumn As XmlElement In xTable.SelectNodes(".//Column")
                    oTable.Columns.Add(xColumn.GetAttribute("Uid"), BoFieldsType.ft_AlphaNumeric)
                Next
                DataSources.DataTables.oItems.Add(xTable.GetAttribute("Uid"), oTable)
            Next
            For Each xItem As XmlElement In x.SelectNodes(".//items//item")
                Items.oItems.Add(xItem.GetAttribute("uid"), New Item(Me, xItem))
            Next
            bVisible = (x.GetAttribute("visible") = "1")
        End Sub

        ''' <summary>A form made visible becomes the active form.</summary>
        Public Property Visible As Boolean
            Get
                Return bVisible
            End Get
            Set(ByVal value As Boolean)
                bVisible = value
                If value Then oApplication.Forms.Activate(Me)
            End Set
        End Property

        Public Sub [Select]()
            Visible = True
        End Sub

        ''' <summary>Stops redrawing; this stand-in draws nothing.</summary>
        Public Sub Freeze(ByVal NewVal As Boolean)
        End Sub

        Public Sub Close()
            ' Closing raises et_FORM_CLOSE alone here; the host also raises et_FORM_UNLOAD once
            ' the form is removed.
            oApplication.RaiseItemEvent(Me, BoEventTypes.et_FORM_CLOSE, "", DefaultAction:=Sub() oApplication.Forms.Remove(Me))
        End Sub

        Friend Sub Show()
            Console.WriteLine("form {0} ""{1}"" pane {2} size {3}x{4}", UniqueID, Title, PaneLevel, ClientWidth, ClientHeight)
            For Each oItem As Item In Items.oItems.Values
                With oItem
                    Dim bHidden As Boolean = Not .Visible OrElse (.FromPane > 0 AndAlso (PaneLevel < .FromPane OrElse PaneLevel > .ToPane))
                    Console.WriteLine("  {0} type {1} at {2},{3} size {4}x{5}{6}{7} {8}", .UniqueID, .Type, .Left, .Top, .Width, .Height,
                                      If(bHidden, " hidden", ""), If(.Enabled, "", " disabled"), .Text)
                    If TypeOf .Specific Is Grid Then CType(.Specific, Grid).Show()
                End With
            Next
        End Sub
    End Class

    Public Class Item
        Public Property UniqueID As String
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property Visible As Boolean
        Public Property Enabled As Boolean
        Public ReadOnly Property Specific As Object
        Friend Type, FromPane, ToPane As Integer
        Friend oSource As UserDataSource

        Friend Sub New(ByVal oForm As Form, ByVal x As XmlElement)
            UniqueID = x.GetAttribute("uid")
            Type = Val(x.GetAttribute("type"))
            Left = Val(x.GetAttribute("left"))
            Top = Val(x.GetAttribute("top"))
            Width = Val(x.GetAttribute("width"))
            Height = Val(x.GetAttribute("height"))
            Visible = x.GetAttribute("visible") <> "0"
            Enabled = x.GetAttribute("enabled") <> "0"
            FromPane = Val(x.GetAttribute("from_pane"))
            ToPane = Val(x.GetAttribute("to_pane"))
            Dim xSpecific As XmlElement = x.SelectSingleNode("specific")
            Dim sAlias As String = x.SelectSingleNode("databind/@alias")?.Value
            oSource = If(sAlias Is Nothing, New UserDataSource, oForm.DataSources.UserDataSources.Item(sAlias))
            Select Case Type
                Case 16, 118 'edit, extended edit
                    Specific = New EditText With {.oSource = oSource}
                ' Button combos (130) get a plain ComboBox here, unlike the host, whose button
                ' combo has its own ButtonCombo class.
                Case 113, 130 'combo box, button combo
                    Dim oCombo As New ComboBox With {.oSource = oSource}
                    For Each xValue As XmlElement In x.SelectNodes(".//ValidValue")
                        oCombo.ValidValues.Add(xValue.GetAttribute("value"), xValue.GetAttribute("description"))
                    Next
                    Specific = oCombo
                Case 128 'grid
                    Dim sTable As String = xSpecific?.GetAttribute("DataTable")
                    Specific = New Grid With {.DataTable = If(sTable = "", New DataTable, oForm.DataSources.DataTables.Item(sTable)),
                                              .CollapseLevel = Val(xSpecific?.GetAttribute("CollapseLevel")),
                                              .SelectionMode = Val(xSpecific?.GetAttribute("SelectionMode"))}
                Case Else
                    ' Buttons (type 4), static texts and every other type get a StaticText holding
                    ' the caption here, whereas the host gives each item type its own class, such
                    ' as Button.
                    Specific = New StaticText With {.Caption = xSpecific?.GetAttribute("caption")}
            End Select
        End Sub

        ''' <summary>Moves the focus to the item; this stand-in draws no focus.</summary>
        Public Sub Click(Optional ByVal ClickType As Integer = 0)
        End Sub

        Friend ReadOnly Property Text As String
            Get
                Return If(TypeOf Specific Is StaticText, Specific.Caption, oSource.ValueEx)
            End Get
        End Property
    End Class

    Public Class StaticText
        Public Property Caption As String
    End Class

    Public Class EditText
        Friend oSource As UserDataSource

        Public Property Value As String
            Get
                Return oSource.ValueEx
            End Get
            Set(ByVal value As String)
                oSource.ValueEx = value
            End Set
        End Property
    End Class

    Public Class ValidValue
        Public Property Value As String
        Public Property Description As String
    End Class

    Public Class ValidValues
        Inherits List(Of ValidValue)

        Public Overloads Sub Add(ByVal Value As String, ByVal Description As String)
            ' Duplicate values are kept here; the host refuses a valid value whose value is
            ' already in the combo.
            Add(New ValidValue With {.Value = Value, .Description = Description})
        End Sub

        Public Overloads Sub Remove(ByVal Index As Object, ByVal SearchType As BoSearchKey)
            If SearchType = BoSearchKey.psk_Index Then RemoveAt(Index) Else RemoveAll(Function(v) v.Value = Index)
        End Sub
    End Class

    Public Class ComboBox
        Friend oSource As UserDataSource
        Public ReadOnly Property ValidValues As New ValidValues

        ''' <summary>The valid value whose value the bound data source holds, or Nothing.</summary>
        Public ReadOnly Property Selected As ValidValue
            Get
                Return ValidValues.Find(Function(v) v.Value = oSource.ValueEx)
            End Get
        End Property

        Public Sub [Select](ByVal SearchKey As Object, Optional ByVal SearchType As BoSearchKey = BoSearchKey.psk_Index)
            Dim oValue As ValidValue = If(SearchType = BoSearchKey.psk_Index, ValidValues(SearchKey), ValidValues.Find(Function(v) v.Value = SearchKey))
            If oValue Is Nothing Then Throw New ArgumentException("Select : no valid value " & SearchKey)
            oSource.ValueEx = oValue.Value
        End Sub
    End Class

    ''' <summary>The rows and columns of a form's data table, every value kept as text.</summary>
    Public Class DataTable
        Friend Event RowsChanged()
        Friend ReadOnly Names As New List(Of String)
        Friend ReadOnly Data As New List(Of List(Of String))
        Public ReadOnly Property Columns As DataColumns
        Public ReadOnly Property Rows As DataRows

        Public Sub New()
            Columns = New DataColumns(Me)
            Rows = New DataRows(Me)
        End Sub

        Friend Sub OnRowsChanged()
            RaiseEvent RowsChanged()
        End Sub

        Public Sub Clear()
            Names.Clear()
            Rows.Clear()
        End Sub

        Private Function ColumnIndex(ByVal Column As Object) As Integer
            If Not TypeOf Column Is String Then Return Column
            ColumnIndex = Names.IndexOf(Column)
            If ColumnIndex = -1 Then Throw New KeyNotFoundException("Column " & Column & " not found")
        End Function

        Public Function GetValue(ByVal Column As Object, ByVal rowIndex As Integer) As Object
            ' GetValue always returns text here, whatever the column's type; the host returns a
            ' value of the column's field type.
            Return Data(rowIndex)(ColumnIndex(Column))
        End Function

        Public Sub SetValue(ByVal Column As Object, ByVal rowIndex As Integer, ByVal Value As Object)
            Data(rowIndex)(ColumnIndex(Column)) = CStr(Value)
        End Sub
    End Class

    Public Class DataColumns
        Private ReadOnly oTable As DataTable

        Friend Sub New(ByVal oTable As DataTable)
            Me.oTable = oTable
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return oTable.Names.Count
            End Get
        End Property

        ''' <summary>
        ''' ColFieldType and MaxLength are ignored, so every column holds text of any length,
        ''' whereas the host keeps each column's values in its field type and length.
        ''' </summary>
        Public Sub Add(ByVal UID As String, ByVal ColFieldType As BoFieldsType, Optional ByVal MaxLength As Integer = 0)
            oTable.Names.Add(UID)
            For Each oRow As List(Of String) In oTable.Data
                oRow.Add("")
            Next
        End Sub
    End Class

    Public Class DataRows
        Private ReadOnly oTable As DataTable

        Friend Sub New(ByVal oTable As DataTable)
            Me.oTable = oTable
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return oTable.Data.Count
            End Get
        End Property

        Public Sub Add(Optional ByVal Count As Integer = 1)
            For i As Integer = 1 To Count
                oTable.Data.Add(Enumerable.Repeat("", oTable.Names.Count).ToList())
            Next
            oTable.OnRowsChanged()
        End Sub

        Public Sub Clear()
            oTable.Data.Clear()
            oTable.OnRowsChanged()
        End Sub
    End Class

    ''' <summary>
    ''' A grid over a data table. With CollapseLevel N, a group row opens at level k whenever columns 1..k
    ''' of a data row differ from the previous one, and each data row follows as a leaf at level N + 1.
    ''' </summary>
    Public Class Grid
        Public WithEvents DataTable As DataTable
        Public Property CollapseLevel As Integer
        Public Property SelectionMode As BoMatrixSelect
        Public ReadOnly Property Rows As GridRows
        Public ReadOnly Property Columns As GridColumns

        Public Sub New()
            Rows = New GridRows(Me)
            Columns = New GridColumns(Me)
        End Sub

        Private Sub DataTable_RowsChanged() Handles DataTable.RowsChanged
            Rows.Collapsed.Clear()
            Rows.SelectedRows.Clear()
        End Sub

        ''' <summary>Each grid row as {level, data row or -1 for a group row, first data row below}.</summary>
        Friend Function Layout() As List(Of Integer())
            Layout = New List(Of Integer())
            For r As Integer = 0 To DataTable.Rows.Count - 1
                Dim k As Integer = 1
                If r > 0 Then
                    Do While k <= CollapseLevel AndAlso DataTable.Data(r).Take(k).SequenceEqual(DataTable.Data(r - 1).Take(k))
                        k += 1
                    Loop
                End If
                For iLevel As Integer = k To CollapseLevel
                    Layout.Add({iLevel, -1, r})
                Next
                Layout.Add({CollapseLevel + 1, r, r})
            Next
        End Function

        Public Function GetDataTableRowIndex(ByVal RowIndex As Integer) As Integer
            Return Layout()(RowIndex)(1)
        End Function

        ''' <summary>Fits the columns to their content; this stand-in draws no columns.</summary>
        Public Sub AutoResizeColumns()
        End Sub

        Friend Sub Show()
            Dim oLayout As List(Of Integer()) = Layout()
            For i As Integer = 0 To oLayout.Count - 1
                Dim sCells As String = If(oLayout(i)(1) = -1, DataTable.Data(oLayout(i)(2))(oLayout(i)(0) - 1), String.Join(" | ", DataTable.Data(oLayout(i)(1))))
                Console.WriteLine("    row {0} level {1}{2}{3}{4}: {5}", i, oLayout(i)(0), If(Rows.IsHidden(i), " hidden", ""),
                                  If(Rows.Collapsed.Contains(i), " collapsed", ""), If(Rows.SelectedRows.Contains(i), " selected", ""), sCells)
            Next
        End Sub
    End Class

    Public Class GridRows
        Private ReadOnly oGrid As Grid
        Friend ReadOnly Collapsed As New HashSet(Of Integer)
        Public ReadOnly Property SelectedRows As New SelectedRows

        Friend Sub New(ByVal oGrid As Grid)
            Me.oGrid = oGrid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return oGrid.Layout().Count
            End Get
        End Property

        Public Function IsLeaf(ByVal RowIndex As Integer) As Boolean
            Return oGrid.GetDataTableRowIndex(RowIndex) <> -1
        End Function

        ''' <summary>The group row one level up, -1 at level 1.</summary>
        Public Function GetParent(ByVal RowIndex As Integer) As Integer
            Dim oLayout As List(Of Integer()) = oGrid.Layout()
            Dim iLevel As Integer = oLayout(RowIndex)(0)
            Return oLayout.FindLastIndex(RowIndex, Function(r) r(0) = iLevel - 1)
        End Function

        Public Sub Collapse(ByVal RowIndex As Integer)
            Collapsed.Add(RowIndex)
        End Sub

        Public Sub Expand(ByVal RowIndex As Integer)
            Collapsed.Remove(RowIndex)
        End Sub

        Friend Sub Toggle(ByVal RowIndex As Integer)
            If Collapsed.Contains(RowIndex) Then Expand(RowIndex) Else Collapse(RowIndex)
        End Sub

        Friend Function IsHidden(ByVal RowIndex As Integer) As Boolean
            Dim iParent As Integer = GetParent(RowIndex)
            Return iParent <> -1 AndAlso (Collapsed.Contains(iParent) OrElse IsHidden(iParent))
        End Function
    End Class

    Public Class SelectedRows
        Inherits List(Of Integer)

        ''' <summary>Selects a row, beside the others where the grid selects several.</summary>
        Public Overloads Sub Add(ByVal RowIndex As Integer, Optional ByVal KeepOthers As Boolean = False)
            ' When it is called with the row alone, this stub drops the earlier selection; the
            ' host's SelectedRows.Add adds the row to it where the grid allows several.
            If Not KeepOthers Then Clear()
            If Not Contains(RowIndex) Then MyBase.Add(RowIndex)
        End Sub
    End Class

    Public Class GridColumns
        Private ReadOnly oGrid As Grid
        Private ReadOnly oColumns As New Dictionary(Of String, GridColumn)

        Friend Sub New(ByVal oGrid As Grid)
            Me.oGrid = oGrid
        End Sub

        ''' <summary>A data column by name or 0-based index, or "RowsHeader".</summary>
        Public Function Item(ByVal Index As Object) As GridColumn
            Dim sName As String = If(TypeOf Index Is String, Index, oGrid.DataTable.Names(Index))
            If sName <> "RowsHeader" AndAlso Not oGrid.DataTable.Names.Contains(sName) Then Throw New KeyNotFoundException("Column " & sName & " not found")
            If Not oColumns.ContainsKey(sName) Then oColumns.Add(sName, New GridColumn)
            Return oColumns(sName)
        End Function
    End Class

    Public Class GridColumn
        Public Property Width As Integer
        Public Property Visible As Boolean = True
        Public Property Editable As Boolean = True
        Public ReadOnly Property TitleObject As New StaticText
    End Class

End Namespace
