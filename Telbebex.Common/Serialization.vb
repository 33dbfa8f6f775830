Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

''' <summary>
''' Saves and restores the state of a set of Windows Forms and custom controls to one binary file,
''' and deletes a numbered folder of such files. Save reads each passed control by its runtime type
''' and appends its values to one of six typed arrays in a clsConfig, each with its own running
''' cursor. Restore reads the file back and walks the controls again, consuming the arrays with the
''' same cursors. Entries carry no keys, so Restore only lines up when it gets the same controls in
''' the same order, with the same kinds of Tag, as the matching Save. Files live under
''' SerializationFolder in a subfolder named by SerializationIndex, and both operations do nothing
''' while IsSerializationEnabled is False.
''' </summary>
Public Class Serialization
    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so everything is used
    ''' through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shared switch that Save and Restore check before anything else; while it is False, which is
    ''' the default for the field, neither method touches the disk or the controls.
    ''' </summary>
    Public Shared Property IsSerializationEnabled() As Boolean
        Get
            Return m_isSerializationEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_isSerializationEnabled = Value
        End Set
    End Property
    Private Shared m_isSerializationEnabled As Boolean


    ''' <summary>
    ''' The setter stores the given base path with a subfolder appended, so setting base yields
    ''' base\Serialization; the getter returns that combined path, not the value that was set. Until
    ''' the setter runs the field is Nothing.
    ''' </summary>
    Public Shared Property SerializationFolder() As String
        Get
            Return m_serializationFolder
        End Get
        Set(ByVal Value As String)
            m_serializationFolder = Path.Combine(Value, "Serialization")
        End Set
    End Property
    Private Shared m_serializationFolder As String

    ''' <summary>
    ''' Name of the subfolder under SerializationFolder that Save and Restore use, so different
    ''' index values keep separate sets of files with the same names; Delete clears one such
    ''' subfolder given its number.
    ''' </summary>
    Public Shared Property SerializationIndex() As Integer
        Get
            Return m_serializationIndex
        End Get
        Set(ByVal Value As Integer)
            m_serializationIndex = Value
        End Set
    End Property
    Private Shared m_serializationIndex As Integer

    ''' <summary>
    ''' Serializable container that BinaryFormatter writes and reads whole, so its fields and their
    ''' types are what the file holds.
    ''' </summary>
    <Serializable()> Private Class clsConfig
        ''' <summary>
        ''' VB array declarations give the upper bound, so each array below has 51 slots, indices 0
        ''' to 50; a Save that needs more than 51 values of one kind throws IndexOutOfRangeException
        ''' before anything is written.
        ''' </summary>
        Private Const MAXELEMENTS As Integer = 50
        ''' <summary>
        ''' Values are grouped by kind and stored as Object: strings, Booleans, integers, Sizes and
        ''' Points; Save and Restore keep the cursors m, i, n, p and k for these arrays and advance
        ''' each once per value.
        ''' </summary>
        Public arrStr(MAXELEMENTS) As Object
        Public arrBln(MAXELEMENTS) As Object
        Public arrInt(MAXELEMENTS) As Object
        Public arrSze(MAXELEMENTS) As Object
        Public arrLct(MAXELEMENTS) As Object
        ''' <summary>
        ''' Holds ArrayLists, read with cursor o: copies of ListBox items and the Tags of tree views
        ''' and several custom controls, which therefore must be an ArrayList or Nothing, with
        ''' serializable contents.
        ''' </summary>
        Public arrLst(MAXELEMENTS) As ArrayList
        ' array is public
    End Class

    ''' <summary>
    ''' Сериализовате данните на обектите от зададените контроли
    ''' 
    ''' </summary>
    ''' <remarks>
    ''' Поддържани десктоп контроли:
    ''' System.Windows.Forms.Form
    ''' System.Windows.Forms.TextBox
    ''' System.Windows.Forms.CheckBox
    ''' System.Windows.Forms.RadioButton
    ''' System.Windows.Forms.ListBox
    ''' System.Windows.Forms.ListView
    ''' System.Windows.Forms.TreeView
    ''' System.Windows.Forms.ComboBox
    ''' System.Windows.Forms.DataGrid
    ''' System.Windows.Forms.DataGridView
    ''' System.Windows.Forms.Splitter
    ''' System.Windows.Forms.TabControl
    ''' 
    ''' Поддържани осигуряващи контроли:
    ''' MIComboBox
    ''' MIDockableToolBar
    ''' MIDataGridViewer
    ''' MITaskPane
    ''' CalendarCombo.CalendarComboBox
    ''' System.Windows.Forms.ToolBar
    ''' </remarks>
    Public Shared Sub Save(ByVal strFile As String, ByVal ParamArray objArr() As Object)
        ' Fresh container in which every slot starts as Nothing, so slots this call does not write
        ' come back as Nothing on Restore.
        Dim funcCfg As New clsConfig()
        Dim arrCtrl As Object
        ' One cursor per array: i for Booleans, k for locations, n for integers, m for strings, p
        ' for sizes, o for lists, all starting at 0. Only the order within each array matters,
        ' since each is read back with its own cursor.
        Dim i As Integer, k As Integer, n As Integer
        Dim m As Integer = 0
        Dim p As Integer = 0
        Dim o As Integer = 0

        ' Checked before any control is read, so a disabled Save leaves any existing file as it
        ' was.
        If Not IsSerializationEnabled Then Return

        ' arrCtrl is Object, so member access on it is late bound; a control lacking a member used
        ' in its branch throws at run time, and that leaves Save, because only the file writing
        ' below is inside Try.
        For Each arrCtrl In objArr

            ' TextBox: its text first, then either the four fields of a ControlTag (two strings,
            ' two integers) or the Tag alone as one string. Restore picks the layout from the Tag
            ' the control holds then, so it must have the same kind of Tag as when saved.
            If TypeOf arrCtrl Is System.Windows.Forms.TextBox Then
                funcCfg.arrStr(m) = arrCtrl.Text
                m += 1
                If TypeOf arrCtrl.Tag Is ControlTag Then
                    Dim ctg As ControlTag = arrCtrl.tag
                    funcCfg.arrStr(m) = ctg.Name
                    funcCfg.arrStr(m + 1) = ctg.Tag
                    m += 2
                    funcCfg.arrInt(n) = ctg.ItemType
                    funcCfg.arrInt(n + 1) = ctg.Type
                    n += 2
                Else
                    funcCfg.arrStr(m) = arrCtrl.Tag
                    m += 1
                End If
            ElseIf TypeOf arrCtrl Is System.Windows.Forms.Form Then

                ' Fixed dialogs keep only their location; other forms also store WindowState and
                ' Size. Restore tests the same border style to know which entries exist.
                If arrCtrl.FormBorderStyle <> System.Windows.Forms.FormBorderStyle.FixedDialog Then
                    funcCfg.arrInt(n) = arrCtrl.WindowState
                    n += 1

                    funcCfg.arrSze(p) = arrCtrl.Size
                    p += 1
                End If
                funcCfg.arrLct(k) = arrCtrl.Location
                k += 1

            ElseIf TypeOf arrCtrl Is System.Windows.Forms.CheckBox Then
                funcCfg.arrBln(i) = arrCtrl.Checked
                i += 1
            ElseIf TypeOf arrCtrl Is System.Windows.Forms.RadioButton Then
                funcCfg.arrBln(i) = arrCtrl.Checked
                i += 1

            ElseIf TypeOf arrCtrl Is System.Windows.Forms.ListBox Then
                ' Items are copied into a new ArrayList so the list, not the ListBox collection,
                ' is serialized; each item must be serializable for BinaryFormatter.
                Dim lst As New System.Collections.ArrayList
                Dim itm As Object

                For Each itm In arrCtrl.Items
                    lst.Add(itm)
                Next
                funcCfg.arrLst(o) = lst
                o += 1
            ElseIf TypeOf arrCtrl Is System.Windows.Forms.ListView Then
                funcCfg.arrInt(n) = arrCtrl.View
                n += 1

            ElseIf TypeOf arrCtrl Is System.Windows.Forms.TreeView Then
                ' The TreeView's Tag is stored as it is in the list array.
                funcCfg.arrLst(o) = arrCtrl.Tag
                o += 1

            ElseIf TypeOf arrCtrl Is System.Windows.Forms.ComboBox Then
                ' Plain ComboBox: Tag as a string and the selected index, which is -1 when nothing
                ' is selected.
                funcCfg.arrStr(m) = arrCtrl.Tag
                m += 1
                funcCfg.arrInt(n) = arrCtrl.SelectedIndex
                n += 1

            ElseIf TypeOf arrCtrl Is System.Windows.Forms.DataGrid Then
                ' DataGrid and DataGridView store two integer entries: the Tag as it is and the
                ' Position of the CurrencyManager the BindingContext gives for the control's
                ' DataSource.
                funcCfg.arrInt(n) = CType(arrCtrl, System.Windows.Forms.DataGrid).Tag
                n += 1
                funcCfg.arrInt(n) = CType(arrCtrl.BindingContext(arrCtrl.DataSource), CurrencyManager).Position
                n += 1

            ElseIf TypeOf arrCtrl Is System.Windows.Forms.DataGridView Then
                funcCfg.arrInt(n) = CType(arrCtrl, System.Windows.Forms.DataGridView).Tag
                n += 1
                funcCfg.arrInt(n) = CType(arrCtrl.BindingContext(arrCtrl.DataSource), CurrencyManager).Position
                n += 1

                'TFS 25411
            ElseIf TypeOf arrCtrl Is System.Windows.Forms.Splitter Then
                ' Splitter position and selected tab index are one integer each.
                funcCfg.arrInt(n) = CType(arrCtrl, System.Windows.Forms.Splitter).SplitPosition
                n += 1

            ElseIf TypeOf arrCtrl Is System.Windows.Forms.TabControl Then
                funcCfg.arrInt(n) = CType(arrCtrl, System.Windows.Forms.TabControl).SelectedIndex
                n += 1
                'end of TFS 25411

            ElseIf TypeOf arrCtrl Is System.Windows.Forms.Control Then
                ' Custom controls are told apart by the simple runtime type name, so a type with
                ' another name falls through to the ControlType dispatch below.
                Dim strCtrlName As String = arrCtrl.GetType.Name
                If strCtrlName = "MIComboBox" Then
                    ' Each named branch ends with Continue For, going straight to the next
                    ' control.
                    funcCfg.arrInt(n) = arrCtrl.GetSelectedIndex()
                    n += 1
                    Continue For
                ElseIf strCtrlName = "MIDockableToolBar" Then
                    ' The toolbar writes to five arrays: dock size then Size into sizes, its
                    ' location, its Tag list and Dock as an integer; Restore reads the two sizes
                    ' in this order, dock size first.
                    funcCfg.arrSze(p) = arrCtrl.GetDockSize
                    p += 1
                    funcCfg.arrSze(p) = arrCtrl.Size
                    p += 1
                    funcCfg.arrLct(k) = arrCtrl.Location
                    k += 1
                    funcCfg.arrLst(o) = arrCtrl.Tag
                    o += 1
                    funcCfg.arrInt(n) = CInt(arrCtrl.Dock)
                    n += 1
                    Continue For
                ElseIf strCtrlName = "MIDataGridViewer" Then
                    funcCfg.arrLst(o) = arrCtrl.Tag
                    o += 1
                    Continue For
                ElseIf strCtrlName = "MITaskPane" Then
                    funcCfg.arrLst(o) = arrCtrl.Tag
                    o += 1
                    ' CInt of a Boolean gives -1 for True and 0 for False; Restore turns it back
                    ' with CBool, where any nonzero value is True.
                    funcCfg.arrInt(n) = CInt(arrCtrl.Visible)
                    n += 1
                    Continue For
                Else
                    ' Any other control is dispatched on its late-bound ControlType property; a
                    ' control without it throws, and a value matching no Case saves nothing.
                    Select Case arrCtrl.ControlType
                        Case "Calendar"
                            funcCfg.arrStr(m) = arrCtrl.Tag
                            m += 1
                        Case "ComboBox"
                            ' Custom combo: selected index first, then the same
                            ' ControlTag-or-string layout as the TextBox branch, so the tag's two
                            ' integers follow the index.
                            funcCfg.arrInt(n) = arrCtrl.GetSelectedIndex()
                            n += 1
                            If TypeOf arrCtrl.Tag Is ControlTag Then
                                Dim ctg As ControlTag = arrCtrl.tag
                                funcCfg.arrStr(m) = ctg.Name
                                funcCfg.arrStr(m + 1) = ctg.Tag
                                m += 2
                                funcCfg.arrInt(n) = ctg.ItemType
                                funcCfg.arrInt(n + 1) = ctg.Type
                                n += 2
                            Else
                                funcCfg.arrStr(m) = arrCtrl.Tag
                                m += 1
                            End If
                        Case "PictureComboBox"
                            ' don't do anything
                        Case "ToolBar"
                            ' DefaultFloatingSize goes into the size slot, and Restore applies
                            ' that slot to Size.
                            funcCfg.arrSze(p) = arrCtrl.DefaultFloatingSize
                            p += 1
                            funcCfg.arrLct(k) = arrCtrl.Location
                            k += 1
                            funcCfg.arrLst(o) = arrCtrl.Tag
                            o += 1
                            funcCfg.arrInt(n) = CInt(arrCtrl.Dock)
                            n += 1
                        Case "ReportComboBox", "ReportUniversalComboBox"
                            ' Report filters store an index, filter text or date or number bounds,
                            ' and an include flag; the flag goes to the Boolean array, so report
                            ' controls share it with check boxes in the order they are passed.
                            funcCfg.arrInt(n) = arrCtrl.GetIndex()
                            n += 1
                            funcCfg.arrBln(i) = arrCtrl.GetIncludeInSELECT()
                            i += 1
                        Case "ReportComparedTextBox"
                            funcCfg.arrInt(n) = arrCtrl.GetIndex()
                            n += 1
                            funcCfg.arrStr(m) = arrCtrl.GetFilterText()
                            m += 1
                            funcCfg.arrBln(i) = arrCtrl.GetIncludeInSELECT()
                            i += 1
                        Case "ReportDateTextBox"
                            ' Four strings: text and Tag of the from date control, then text and
                            ' Tag of the to date control.
                            funcCfg.arrStr(m) = arrCtrl.GetDateControlFrom().Text
                            m += 1
                            funcCfg.arrStr(m) = arrCtrl.GetDateControlFrom().Tag
                            m += 1
                            funcCfg.arrStr(m) = arrCtrl.GetDateControlTo().Text
                            m += 1
                            funcCfg.arrStr(m) = arrCtrl.GetDateControlTo().Tag
                            m += 1
                            funcCfg.arrBln(i) = arrCtrl.GetIncludeInSELECT()
                            i += 1
                        Case "ReportDocumentNumberTextBox"
                            funcCfg.arrStr(m) = arrCtrl.GetDocumentNumberFrom()
                            m += 1
                            funcCfg.arrStr(m) = arrCtrl.GetDocumentNumberTo()
                            m += 1
                            funcCfg.arrBln(i) = arrCtrl.GetIncludeInSELECT()
                            i += 1
                        Case "ReportTextBox"
                            funcCfg.arrStr(m) = arrCtrl.GetFilterText()
                            m += 1
                            funcCfg.arrBln(i) = arrCtrl.GetIncludeInSELECT()
                            i += 1
                    End Select
                End If

            End If
        Next

        Try
            ' Target path is SerializationFolder\index\strFile; both folder levels are created if
            ' missing.
            Dim strCurrentFolder As String = Serialization.SerializationFolder
            If Not Directory.Exists(strCurrentFolder) Then
                Directory.CreateDirectory(strCurrentFolder)
            End If
            Dim strIndx As String = m_serializationIndex.ToString()
            If Not Directory.Exists(strCurrentFolder & "\" & strIndx) Then
                Directory.CreateDirectory(strCurrentFolder & "\" & strIndx)
            End If

            ' File.Create overwrites any existing file, so each Save replaces the whole saved
            ' state for that name. Any error from here on is logged through WriteError and not
            ' rethrown.
            Using CFile As Stream = File.Create(strCurrentFolder & "\" & strIndx & "\" & strFile)
                Dim s As New BinaryFormatter
                s.Serialize(CFile, funcCfg)
                CFile.Close()
            End Using
        Catch ex As Exception
            WriteError(ex, "CommonClasses.Serialization.Save")

        End Try
    End Sub
    ''' <summary>
    ''' Възстановява обектите от зададените контроли
    ''' 
    ''' </summary>
    ''' <remarks>
    ''' Поддържани десктоп контроли:
    ''' System.Windows.Forms.Form
    ''' System.Windows.Forms.TextBox
    ''' System.Windows.Forms.CheckBox
    ''' System.Windows.Forms.RadioButton
    ''' System.Windows.Forms.ListBox
    ''' System.Windows.Forms.ListView
    ''' System.Windows.Forms.TreeView
    ''' System.Windows.Forms.ComboBox
    ''' System.Windows.Forms.DataGrid
    ''' System.Windows.Forms.DataGridView
    ''' System.Windows.Forms.Splitter
    ''' System.Windows.Forms.TabControl
    ''' 
    ''' Поддържани осигуряващи контроли:
    ''' MIComboBox
    ''' MIDockableToolBar
    ''' MIDataGridViewer
    ''' MITaskPane
    ''' CalendarCombo.CalendarComboBox
    ''' System.Windows.Forms.ToolBar
    ''' </remarks>
    Public Shared Sub Restore(ByVal strFile As String, ByVal ParamArray objArr() As Object)
        ' Replaced by the deserialized container; the same six cursors then read it in the order
        ' Save wrote it.
        Dim funcCfg As New clsConfig()
        Dim arrCtrl As Object
        Dim i As Integer, k As Integer, n As Integer
        Dim m As Integer = 0
        Dim p As Integer = 0
        Dim o As Integer = 0

        If Not m_isSerializationEnabled Then Return

        Try
            ' Folders are created even when reading, so a first Restore leaves empty folders
            ' behind; a missing file returns without changing any control.
            If Not Directory.Exists(Serialization.SerializationFolder) Then
                Directory.CreateDirectory(Serialization.SerializationFolder)
            End If
            Dim CurrentIndex As String = CStr(Serialization.SerializationIndex)
            If Not Directory.Exists(Serialization.SerializationFolder & "\" & CurrentIndex) Then
                Directory.CreateDirectory(Serialization.SerializationFolder & "\" & CurrentIndex)
            End If
            If File.Exists(Serialization.SerializationFolder & "\" & CurrentIndex & "\" & strFile) Then

                ' Read serialized objects.
                Using CFile As Stream = File.OpenRead(Serialization.SerializationFolder & "\" & CurrentIndex & "\" & strFile)
                    Dim s As New BinaryFormatter
                    ' DirectCast requires the stored object to be a clsConfig; other content, like
                    ' any read or format error, is logged and Restore returns before touching a
                    ' control.
                    funcCfg = DirectCast(s.Deserialize(CFile), clsConfig)
                    CFile.Close()
                End Using
            Else
                Return
            End If
        Catch ex As Exception
            WriteError(ex, "CommonClasses.Serialization.Restore")
            Return
        End Try


        ' Same dispatch order as Save; passing controls of other types or in another order than at
        ' save time hands each control values meant for another.
        For Each arrCtrl In objArr

            If TypeOf arrCtrl Is TextBox Then
                arrCtrl.Text = funcCfg.arrStr(m)
                m += 1

                ' The live Tag decides the layout: a ControlTag gets its four fields overwritten
                ' and is put back, anything else receives the next saved string.
                If TypeOf arrCtrl.Tag Is ControlTag Then
                    Dim ctg As ControlTag = arrCtrl.tag
                    ctg.Name = funcCfg.arrStr(m)
                    ctg.Tag = funcCfg.arrStr(m + 1)
                    m += 2
                    ctg.ItemType = funcCfg.arrInt(n)
                    ctg.Type = funcCfg.arrInt(n + 1)
                    n += 2
                    arrCtrl.Tag = ctg
                Else
                    arrCtrl.Tag = funcCfg.arrStr(m)
                    m += 1
                End If
            ElseIf TypeOf arrCtrl Is Form Then
                Dim flgMax As Boolean = True

                ' Only a saved Maximized state is applied; then the size and location entries are
                ' skipped by advancing p and k, and flgMax keeps the location from being set. Any
                ' other saved state applies the saved Size and leaves WindowState as it is.
                If arrCtrl.FormBorderStyle <> System.Windows.Forms.FormBorderStyle.FixedDialog Then
                    If funcCfg.arrInt(n) = FormWindowState.Maximized Then
                        arrCtrl.WindowState = funcCfg.arrInt(n)
                        flgMax = False
                        p += 1
                        k += 1
                    Else
                        arrCtrl.Size = funcCfg.arrSze(p)
                        p += 1
                    End If

                    n += 1
                End If
                ' Location is applied, then clamped to the primary screen: negative coordinates go
                ' to 0, and a form past the right or bottom edge is shrunk to the screen if larger
                ' and moved back inside. Example: screen width 1920, X 1500, width 600 gives 2100
                ' > 1920; the width fits, so X becomes 1320.
                If flgMax Then
                    arrCtrl.Location = funcCfg.arrLct(k)
                    k += 1

                    Dim scrPrimary As System.Windows.Forms.Screen = Screen.PrimaryScreen
                    If arrCtrl.Location.X < 0 Then arrCtrl.Location = New Point(0, arrCtrl.Location.Y)
                    If arrCtrl.Location.Y < 0 Then arrCtrl.Location = New Point(arrCtrl.Location.X, 0)
                    If (arrCtrl.Location.X + arrCtrl.Width) > scrPrimary.Bounds.Width Then
                        If scrPrimary.Bounds.Width < arrCtrl.Width Then
                            arrCtrl.Width = scrPrimary.Bounds.Width
                        End If
                        arrCtrl.Location = New Point(scrPrimary.Bounds.Width - arrCtrl.Width, arrCtrl.Location.Y)
                    End If
                    If (arrCtrl.Location.Y + arrCtrl.Height) > scrPrimary.Bounds.Height Then
                        If scrPrimary.Bounds.Height < arrCtrl.Height Then
                            arrCtrl.Height = scrPrimary.Bounds.Height
                        End If
                        arrCtrl.Location = New Point(arrCtrl.Location.X, scrPrimary.Bounds.Height - arrCtrl.Height)
                    End If

                End If
            ElseIf TypeOf arrCtrl Is CheckBox Then
                arrCtrl.Checked = funcCfg.arrBln(i)
                i += 1
            ElseIf TypeOf arrCtrl Is RadioButton Then
                arrCtrl.Checked = funcCfg.arrBln(i)
                i += 1

            ElseIf TypeOf arrCtrl Is ListBox Then
                ' Saved items are added after any items the list already holds.
                Dim lst As Object
                For Each lst In funcCfg.arrLst(o)
                    arrCtrl.Items.Add(lst)
                Next
                o += 1
            ElseIf TypeOf arrCtrl Is ListView Then
                arrCtrl.View = funcCfg.arrInt(n)
                n += 1

            ElseIf TypeOf arrCtrl Is TreeView Then
                arrCtrl.Tag = funcCfg.arrLst(o)
                o += 1

            ElseIf TypeOf arrCtrl Is ComboBox Then
                ' Selection is set only when the saved index is at most Items.Count - 1. Example:
                ' 3 items and a saved 5 gives 2 >= 5, false, so the selection stays; a saved -1
                ' passes and clears it. n advances either way.
                arrCtrl.Tag = funcCfg.arrStr(m)
                m += 1
                Try
                    If arrCtrl.Items.Count - 1 >= funcCfg.arrInt(n) Then
                        arrCtrl.SelectedIndex = funcCfg.arrInt(n)
                    End If
                Catch ex As ArgumentOutOfRangeException
                    WriteError(ex, "CommonClasses.Serialization.Restore")
                End Try

                n += 1

            ElseIf TypeOf arrCtrl Is DataGrid Then
                ' Consumes the two integers Save wrote for a grid, so later integer entries stay
                ' aligned.
                arrCtrl.Tag = funcCfg.arrInt(n)
                n += 1
                arrCtrl.Text = funcCfg.arrInt(n)
                n += 1

            ElseIf TypeOf arrCtrl Is DataGridView Then
                arrCtrl.Tag = funcCfg.arrInt(n)
                n += 1
                arrCtrl.Text = funcCfg.arrInt(n)
                n += 1
                'TFS 25411
            ElseIf TypeOf arrCtrl Is System.Windows.Forms.Splitter Then
                ' Splitter position and tab index are set straight from the saved integer, with no
                ' range check.
                CType(arrCtrl, System.Windows.Forms.Splitter).SplitPosition = funcCfg.arrInt(n)
                n += 1

            ElseIf TypeOf arrCtrl Is System.Windows.Forms.TabControl Then
                CType(arrCtrl, System.Windows.Forms.TabControl).SelectedIndex = funcCfg.arrInt(n)
                n += 1
                'end of TFS 25411
            ElseIf TypeOf arrCtrl Is System.Windows.Forms.Control Then
                ' Same name-based dispatch as in Save.
                Dim strCtrlName As String = arrCtrl.GetType.Name
                If strCtrlName = "MIComboBox" Then
                    Try
                        ' Same bound check as the ComboBox branch, using the custom control's
                        ' ItemsCount.
                        If arrCtrl.ItemsCount - 1 >= funcCfg.arrInt(n) Then
                            arrCtrl.SetSelectedIndex(funcCfg.arrInt(n))
                        End If
                    Catch ex As ArgumentOutOfRangeException
                        WriteError(ex, "CommonClasses.Serialization.Restore")
                    End Try
                    n += 1
                    Continue For
                ElseIf strCtrlName = "MIDockableToolBar" Then
                    ' Reads its list, integer, location and two size entries; the first size goes
                    ' to SetDockSize and the second to Size, matching the order Save wrote them.
                    arrCtrl.Tag = funcCfg.arrLst(o)
                    o += 1

                    Try
                        arrCtrl.Dock = CInt(funcCfg.arrInt(n))
                        n += 1
                    Catch ex As System.InvalidCastException
                        'само при първо инстанциране на MIToolBar без Dock
                        arrCtrl.Dock = 0
                    End Try

                    arrCtrl.Location = funcCfg.arrLct(k)
                    k += 1
                    arrCtrl.SetDockSize(funcCfg.arrSze(p))
                    p += 1
                    arrCtrl.Size = funcCfg.arrSze(p)
                    p += 1

                    ' Same primary-screen clamping as for forms, applied after both sizes are set.
                    Dim scrPrimary As System.Windows.Forms.Screen = Screen.PrimaryScreen
                    If arrCtrl.Location.X < 0 Then arrCtrl.Location = New Point(0, arrCtrl.Location.Y)
                    If arrCtrl.Location.Y < 0 Then arrCtrl.Location = New Point(arrCtrl.Location.X, 0)
                    If (arrCtrl.Location.X + arrCtrl.Width) > scrPrimary.Bounds.Width Then
                        If scrPrimary.Bounds.Width < arrCtrl.Width Then
                            arrCtrl.Width = scrPrimary.Bounds.Width
                        End If
                        arrCtrl.Location = New Point(scrPrimary.Bounds.Width - arrCtrl.Width, arrCtrl.Location.Y)
                    End If
                    If (arrCtrl.Location.Y + arrCtrl.Height) > scrPrimary.Bounds.Height Then
                        If scrPrimary.Bounds.Height < arrCtrl.Height Then
                            arrCtrl.Height = scrPrimary.Bounds.Height
                        End If
                        arrCtrl.Location = New Point(arrCtrl.Location.X, scrPrimary.Bounds.Height - arrCtrl.Height)
                    End If

                    Continue For
                ElseIf strCtrlName = "MIDataGridViewer" Then
                    arrCtrl.Tag = funcCfg.arrLst(o)
                    o += 1
                    Continue For
                ElseIf strCtrlName = "MITaskPane" Then
                    arrCtrl.Tag = funcCfg.arrLst(o)
                    o += 1
                    ' CBool turns the saved -1 or 0 back into True or False.
                    arrCtrl.Visible = CBool(funcCfg.arrInt(n))
                    n += 1
                    Continue For
                Else
                    ' Each case here must read the same number and kinds of values its Save case
                    ' wrote, or every later entry in those arrays shifts.
                    Select Case arrCtrl.ControlType
                        Case "Calendar"
                            arrCtrl.Tag = funcCfg.arrStr(m)
                            m += 1
                        Case "ComboBox"
                            ' Index is set only when it is at most ItemsCount - 1, then the
                            ' ControlTag-or-string layout follows as in Save.
                            Try
                                If arrCtrl.ItemsCount - 1 >= funcCfg.arrInt(n) Then
                                    arrCtrl.SetSelectedIndex(funcCfg.arrInt(n))
                                End If
                            Catch ex As ArgumentOutOfRangeException
                                WriteError(ex, "CommonClasses.Serialization.Restore")
                            End Try
                            n += 1
                            If TypeOf arrCtrl.Tag Is ControlTag Then
                                Dim ctg As ControlTag = arrCtrl.tag
                                ctg.Name = funcCfg.arrStr(m)
                                ctg.Tag = funcCfg.arrStr(m + 1)
                                m += 2
                                ctg.ItemType = funcCfg.arrInt(n)
                                ctg.Type = funcCfg.arrInt(n + 1)
                                n += 2
                                arrCtrl.Tag = ctg
                            Else
                                arrCtrl.Tag = funcCfg.arrStr(m)
                                m += 1
                            End If
                        Case "PictureComboBox"
                            ' don't do anything
                        Case "ToolBar"
                            ' Reads Tag, location and size, clamps the toolbar to the primary
                            ' screen, then sets Dock last from the saved integer.
                            arrCtrl.Tag = funcCfg.arrLst(o)
                            o += 1
                            arrCtrl.Location = funcCfg.arrLct(k)
                            k += 1
                            arrCtrl.Size = funcCfg.arrSze(p)
                            p += 1

                            Dim scrPrimary As System.Windows.Forms.Screen = Screen.PrimaryScreen
                            If arrCtrl.Location.X < 0 Then arrCtrl.Location = New Point(0, arrCtrl.Location.Y)
                            If arrCtrl.Location.Y < 0 Then arrCtrl.Location = New Point(arrCtrl.Location.X, 0)
                            If (arrCtrl.Location.X + arrCtrl.Width) > scrPrimary.Bounds.Width Then
                                If scrPrimary.Bounds.Width < arrCtrl.Width Then
                                    arrCtrl.Width = scrPrimary.Bounds.Width
                                End If
                                arrCtrl.Location = New Point(scrPrimary.Bounds.Width - arrCtrl.Width, arrCtrl.Location.Y)
                            End If
                            If (arrCtrl.Location.Y + arrCtrl.Height) > scrPrimary.Bounds.Height Then
                                If scrPrimary.Bounds.Height < arrCtrl.Height Then
                                    arrCtrl.Height = scrPrimary.Bounds.Height
                                End If
                                arrCtrl.Location = New Point(arrCtrl.Location.X, scrPrimary.Bounds.Height - arrCtrl.Height)
                            End If

                            Try
                                arrCtrl.Dock = CInt(funcCfg.arrInt(n))
                                n += 1
                            Catch ex As System.InvalidCastException
                                'само при първо инстанциране на MIToolBar без Dock
                                arrCtrl.Dock = 0
                            End Try

                        Case "ReportComboBox", "ReportUniversalComboBox"
                            ' An index that SetIndex rejects with ArgumentOutOfRangeException is
                            ' logged and skipped; n still advances so the next integer stays
                            ' aligned.
                            Try
                                arrCtrl.SetIndex(funcCfg.arrInt(n))
                            Catch ex As ArgumentOutOfRangeException
                                WriteError(ex, "CommonClasses.Serialization.Restore")
                            End Try
                            n += 1
                            arrCtrl.SetIncludeInSELECT = funcCfg.arrBln(i)
                            i += 1
                        Case "ReportComparedTextBox"
                            arrCtrl.SetIndex(funcCfg.arrInt(n))
                            n += 1
                            arrCtrl.SetFilterText(funcCfg.arrStr(m))
                            m += 1
                            arrCtrl.SetIncludeInSELECT(funcCfg.arrBln(i))
                            i += 1
                        Case "ReportDateTextBox"
                            ' Four strings in Save's order: from text, from Tag, to text, to Tag.
                            arrCtrl.GetDateControlFrom().Text = funcCfg.arrStr(m)
                            m += 1
                            arrCtrl.GetDateControlFrom().Tag = funcCfg.arrStr(m)
                            m += 1
                            arrCtrl.GetDateControlTo().Text = funcCfg.arrStr(m)
                            m += 1
                            arrCtrl.GetDateControlTo().Tag = funcCfg.arrStr(m)
                            m += 1
                            arrCtrl.SetIncludeInSELECT(funcCfg.arrBln(i))
                            i += 1
                        Case "ReportDocumentNumberTextBox"
                            arrCtrl.SetDocumentNumberFrom(funcCfg.arrStr(m))
                            m += 1
                            arrCtrl.SetDocumentNumberTo(funcCfg.arrStr(m))
                            m += 1
                            arrCtrl.SetIncludeInSELECT(funcCfg.arrBln(i))
                            i += 1
                        Case "ReportTextBox"
                            arrCtrl.SetFilterText(funcCfg.arrStr(m))
                            m += 1
                            arrCtrl.SetIncludeInSELECT(funcCfg.arrBln(i))
                            i += 1
                    End Select
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes each file directly inside SerializationFolder\UserID, reporting progress through
    ''' SetMDIPercent, and returns True when done, also for an empty folder. Returns False when the
    ''' folder does not exist or any step throws, logging the error; subfolders and the folder
    ''' itself are left.
    ''' </summary>
    Public Shared Function Delete(ByVal UserID As Integer) As Boolean
        Dim UserFolder As String = SerializationFolder & "\" & UserID.ToString
        Dim arrFiles As String()
        Dim i As Integer
        Dim FileD As System.IO.FileInfo

        Try
            If System.IO.Directory.Exists(UserFolder) Then
                arrFiles = System.IO.Directory.GetFiles(UserFolder)
                ' Progress is i / (count - 1) * 100, so the first file reports 0 and the last 100.
                ' Example: 5 files report 0, 25, 50, 75, 100. A single file would divide by zero,
                ' so it reports 100 directly.
                For i = 0 To arrFiles.Length - 1
                    FileD = New System.IO.FileInfo(arrFiles(i))
                    FileD.Delete()
                    If arrFiles.Length <> 1 Then
                        SetMDIPercent(i / (arrFiles.Length - 1) * 100)
                    Else
                        SetMDIPercent(100)
                    End If
                Next
                ' -1 is sent once the loop ends, also for an empty folder, and again on failure.
                SetMDIPercent(-1)
            Else
                Return False
            End If
        Catch ex As Exception
            SetMDIPercent(-1)
            WriteError(ex, "CommonClasses.Serialization.Delete")
            Return False
        End Try
        Return True
    End Function
End Class
