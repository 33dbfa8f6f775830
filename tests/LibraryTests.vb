<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Amounts are written out in words with the currency of the given country.
''' </summary>
Public Class NumberToTextTests
    <Theory>
    <InlineData(1234.56, "Хиляда двеста тридесет и четири лева и 56 стотинки")>
    <InlineData(2000, "Две хиляди лева")>
    <InlineData(2, "Два лева")>
    <InlineData(22, "Двадесет и два лева")>
    <InlineData(102, "Сто и два лева")>
    <InlineData(1001, "Хиляда и един лева")>
    <InlineData(110, "Сто и десет лева")>
    <InlineData(0, "Нула лева")>
    Public Sub BulgarianAmountsInWords(ByVal value As Double, ByVal expected As String)
        ' Stotinki appear only when there is a fraction. "и" joins the last part, as in 1001 or
        ' 110, and zero is written as "Нула".
        Assert.Equal(expected, NumberToText.Convert(value, CommonModule.TLanguage.Bulgarian, CommonModule.TCountry.Bulgaria))
    End Sub

    ''' <summary>
    ''' In English, each country brings its own currency. A fraction is given in digits with its
    ''' minor unit, while a whole amount ends with "only" and uses the singular for one.
    ''' </summary>
    <Theory>
    <InlineData(CommonModule.TCountry.Russia, "Двадцать один рубль 50 копеек", "Минус один рубль ровно")>
    <InlineData(CommonModule.TCountry.Kenya, "Twenty one kenyan shillings 50 cents", "Minus one kenyan shilling only")>
    <InlineData(CommonModule.TCountry.Malta, "Twenty one euros 50 cents", "Minus one euro only")>
    Public Sub OtherCountriesUseTheirCurrency(ByVal country As CommonModule.TCountry, ByVal expected As String, ByVal minusOne As String)
        Assert.Equal(expected, NumberToText.Convert(21.5, CommonModule.TLanguage.English, country))
        Assert.Equal(minusOne, NumberToText.Convert(-1, CommonModule.TLanguage.English, country))
    End Sub

    <Fact>
    Public Sub NegativeBulgarianAmountRaises()
        ' A negative amount raises for Bulgarian, while the other countries write it with "Minus".
        Assert.Throws(Of ArgumentException)(Function() NumberToText.Convert(-1, CommonModule.TLanguage.Bulgarian, CommonModule.TCountry.Bulgaria))
    End Sub
End Class

''' <summary>
''' CalcString follows operator precedence and parentheses, with ^ as power and ! as factorial. For
''' example, 2^3+3! = 8 + 6 = 14, and 10/4-1 = 1.5.
''' </summary>
Public Class CalcStringTests
    <Theory>
    <InlineData("2+3*4", 14)>
    <InlineData("(2+3)*(1+1)", 10)>
    <InlineData("2^3+3!", 14)>
    <InlineData("10/4-1", 1.5)>
    Public Sub EvaluatesArithmetic(ByVal expr As String, ByVal expected As Double)
        ' Compared to six decimal places.
        Assert.Equal(expected, CalcString(expr), 6)
    End Sub

    <Fact>
    Public Sub UnmatchedParenthesisOrEmptyGivesZero()
        ' A closing parenthesis with no opening one gives 0.
        Assert.Equal(0.0, CalcString(")1+(2"))
        ' Runs on a task with a five-second wait, so a parse that never ends fails the test
        ' instead of hanging it.
        Dim unclosed As Threading.Tasks.Task(Of Double) = Threading.Tasks.Task.Run(Function() CalcString("(2+3"))
        Assert.True(unclosed.Wait(5000))
        Assert.Equal(0.0, unclosed.Result)
        Assert.Equal(0.0, CalcString(""))
    End Sub
End Class

Public Class SqlTextTests
    <Fact>
    Public Sub QualifyHelpersDropOrEscapeCharacters()
        ' QualifySQL drops apostrophes, brackets and %, and QualifySQLAllias drops the dot and
        ' semicolon. QualifyRowFilter brackets % and * and doubles the apostrophe, the escaping
        ' that a DataView row filter needs.
        Assert.Equal("OBrien 50", QualifySQL("O'Brien [50%]"))
        Assert.Equal("dboName", QualifySQLAllias("dbo.Name;"))
        Assert.Equal("5[%] a[*]b''s", QualifyRowFilter("5% a*b's"))
    End Sub

    <Fact>
    Public Sub ReplaceSqlReplacesOneClauseAndKeepsTheTail()
        ' The output has upper-case keywords, and the new clause replaces the old one up to the
        ' next keyword. Without a tail, the result keeps a trailing space.
        Assert.Equal("SELECT a FROM t WHERE y=2 ", ReplaceSQL("select a from t where x=1", "where", "y=2"))
        Assert.Equal("SELECT a FROM t WHERE y=2 ORDER BY a", ReplaceSQL("select a from t where x=1 order by a", "where", "y=2"))
        ' A missing clause or empty SQL gives an empty string.
        Assert.Equal("", ReplaceSQL("select a from t", "where", "y=2"))
        Assert.Equal("", ReplaceSQL("", "where", "y=2"))
    End Sub
End Class

Public Class HelperTests
    <Fact>
    Public Sub GroupedTableSumsTheColumn()
        Dim tbl As New DataTable()
        tbl.Columns.Add("Name", GetType(String))
        Dim qtty As DataColumn = tbl.Columns.Add("Qtty", GetType(Double))
        tbl.Rows.Add("A", 2) : tbl.Rows.Add("B", 1) : tbl.Rows.Add("A", 3)
        ' Rows are grouped by Name and Qtty is summed: A is 2 + 3 = 5 and B is 1, in order of
        ' first appearance.
        Dim result As DataTable = GetGroupedTable(tbl, New String() {"Name"}, qtty)
        Assert.Equal(2, result.Rows.Count)
        Assert.Equal(5.0, result.Rows(0)("Qtty"))
        Assert.Equal(1.0, result.Rows(1)("Qtty"))
        ' The source table keeps its three rows.
        Assert.Equal(3, tbl.Rows.Count)
    End Sub

    <Fact>
    Public Sub NumberAndTextHelpers()
        ' Halves round away from zero, so 1.25 gives 1.3 and -1.25 gives -1.3. Math.Round's
        ' default would give 1.2 for 1.25.
        Assert.Equal(1.3, MIRound(1.25, 1))
        Assert.Equal(-1.3, MIRound(-1.25, 1))
        Dim parsed As Double
        ' A comma thousands separator is accepted.
        Assert.True(MINumericParse("1,234.5", parsed))
        Assert.Equal(1234.5, parsed)
        Assert.False(MINumericParse("abc", parsed))
        ' A sale gives -1, a delivery +1, and an invoice 0.
        Assert.Equal(-1, OP_GetOperationSign(CommonModule.TOperType.Sale))
        Assert.Equal(1, OP_GetOperationSign(CommonModule.TOperType.Delivery))
        Assert.Equal(0, OP_GetOperationSign(CommonModule.TOperType.Invoice))
        Assert.Equal("en-US", GetCultureName(CommonModule.TLanguage.English))
        ' True gives the neutral culture name.
        Assert.Equal("sr", GetCultureName(CommonModule.TLanguage.Serbian, True))
        ' A language value outside the enum falls back to bg-BG.
        Assert.Equal("bg-BG", GetCultureName(CType(99, CommonModule.TLanguage)))
        ' %1 and %2 are replaced by the arguments in order.
        Assert.Equal("Saved 3 of 5", GetResStringWithParams("Saved %1 of %2", "3", "5"))
        Assert.Equal("YWI=", Base64Encode("ab"))
        Assert.Equal(CrystalDecisions.Shared.RoundingFormat.RoundToHundredth, DiscountRounding(2))
        ' A value with no matching rounding falls back to 0, that is RoundToUnit.
        Assert.Equal(CType(0, CrystalDecisions.Shared.RoundingFormat), DiscountRounding(9))
    End Sub

    <Fact>
    Public Sub BarcodeIsTheFastKeysBeforeEnter()
        Dim code As String = Nothing
        Dim key As Integer
        For Each c As Char In "12345678"
            key = AscW(c)
            ' Keys are fed in quick succession, and none is reported before Enter.
            Assert.False(BarCodeDetect(key, code))
        Next
        key = 13
        ' Enter (13) after eight keys reports a barcode, gives the collected text and changes key
        ' to 8.
        Assert.True(BarCodeDetect(key, code))
        Assert.Equal("12345678", code)
        Assert.Equal(8, key)
        For Each c As Char In "123"
            key = AscW(c)
            BarCodeDetect(key, code)
        Next
        key = 13
        ' Three keys before Enter are not reported as a barcode.
        Assert.False(BarCodeDetect(key, code))

        Dim any As String = Nothing
        IsBarcodeDetected(AscW("a"c), any)
        IsBarcodeDetected(AscW("b"c), any)
        ' IsBarcodeDetected accepts two characters before Enter.
        Assert.True(IsBarcodeDetected(13, any))
        Assert.Equal("ab", any)
    End Sub

    <Fact>
    Public Sub ImportOperationRowsAreTyped()
        Dim tbl As New ImportOperationTable()
        Dim row As ImportOperationRow = tbl.NewImportOperationRow()
        ' A new typed row reads 0 for PartnerID before it is set.
        Assert.Equal(0, row.PartnerID)
        row.PartnerID = 3 : row.LocationID = 4 : row.OperatorID = 5 : row.ItemID = 6 : row.Quantity = 2.5
        tbl.Rows.Add(row)
        Dim stored As ImportOperationRow = CType(tbl.Rows(0), ImportOperationRow)
        Assert.Equal(New Object() {3, 4, 5, 6, 2.5}, stored.ItemArray)
        ' The columns are ordered PartnerID, LocationID, OperatorID, ItemID, Quantity, so Quantity
        ' is at index 4.
        Assert.Equal(4, tbl.Columns.IndexOf(tbl.QuantityColumn))
    End Sub
End Class

Public Class CryptoTests
    <Fact>
    Public Sub EncryptionRoundTripsAndIsDeterministic()
        ' Cyrillic text checks that the UTF-8 conversion survives the round trip.
        Dim secret As String = Crypto.EncryptText("пароль 1234")
        Assert.NotEqual("пароль 1234", secret)
        Assert.Equal(secret, Crypto.EncryptText("пароль 1234"))
        Assert.Equal("пароль 1234", Crypto.DecryptText(secret))
        ' Nothing and an empty string both give an empty string in each direction.
        Assert.Equal("", Crypto.EncryptText(Nothing))
        Assert.Equal("", Crypto.DecryptText(""))
        BlockData = "block 7"
        Assert.Equal("block 7", BlockData)
    End Sub

    <Fact>
    Public Sub DecryptToFileWritesEachStatement()
        Dim dir As String = TempFolder()
        ' DecryptToFile writes SQLLog.txt in the given folder, with each decrypted statement
        ' followed by a line of 60 dashes.
        DecryptToFile(New Object() {Crypto.EncryptText("SELECT 1"), Crypto.EncryptText("SELECT 2")}, dir)
        Dim lines As String() = File.ReadAllLines(Path.Combine(dir, "SQLLog.txt"))
        Assert.Equal(New String() {"SELECT 1", New String("-"c, 60), "SELECT 2", New String("-"c, 60)}, lines)
    End Sub

    ''' <summary>
    ''' The GUID in "N" format gives each call its own new folder.
    ''' </summary>
    Friend Shared Function TempFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function
End Class

Public Class ErrorLogTests
    Private Function LogText() As String
        ' Joins every .Log file in AppPath, so the assertions do not depend on a particular file
        ' name.
        Return String.Join("", Directory.GetFiles(AppPath, "*.Log").Select(Function(f) File.ReadAllText(f)))
    End Function

    <Fact>
    Public Sub WriteErrorAppendsToTheLog()
        AppPath = CryptoTests.TempFolder()
        Try
            Throw New InvalidOperationException("boom")
        Catch ex As Exception
            ' WriteError records the method name and the exception message on separate labelled
            ' lines.
            WriteError(ex, "Tests.Method")
        End Try
        Assert.Contains("Method name: Tests.Method", LogText())
        Assert.Contains("Exception: boom", LogText())
    End Sub

    <Fact>
    Public Sub DataDisposeEmptiesAndLogsInsteadOfRaising()
        AppPath = CryptoTests.TempFolder()
        Dim ds As New DataSet()
        ds.Tables.Add("A").Columns.Add("X")
        ds.Tables.Add("B").Rows.Clear()
        Dim kept As DataTable = ds.Tables("A")
        ' DataDispose clears the tables' columns and sets the caller's variable to Nothing. The
        ' table kept aside shows the clearing.
        DataDispose(ds)
        Assert.Null(ds)
        Assert.Equal(0, kept.Columns.Count)

        Dim loose As New DataColumn("Loose")
        ' A column in no table is logged with its name between asterisks instead of raising.
        DataDispose(loose)
        Assert.Contains("DataDispose(DataColumn(*Loose*)", LogText())
    End Sub

    <Fact>
    Public Sub MailWithoutAServerIsLoggedNotRaised()
        AppPath = CryptoTests.TempFolder()
        ' With no reachable mail server, the failure is logged under the method's name and not
        ' raised.
        SendMailViaPublicServer("a@example.com", "b@example.com", "Subject", "Body")
        Assert.Contains("CommonModule.SendMailViaPublicServer", LogText())
    End Sub
End Class

Public Class WinFormsTests
    <Fact>
    Public Sub SerializationSavesRestoresAndDeletesControlState()
        ' Collects every value passed to SetMDIPercent. Over the whole test it must receive
        ' exactly 100 and then -1.
        Dim percents As New List(Of Double)
        Serialization.IsSerializationEnabled = True
        Serialization.SerializationFolder = CryptoTests.TempFolder()
        ' The index names the subfolder "7" under SerializationFolder, where the files go.
        Serialization.SerializationIndex = 7
        SetMDIPercent = AddressOf percents.Add
        Dim text As New TextBox() With {.Text = "saved", .Tag = "tag"}
        Dim check As New CheckBox() With {.Checked = True}
        Dim combo As New ComboBox()
        combo.Items.AddRange(New Object() {"a", "b", "c"})
        combo.SelectedIndex = 2
        ' Saves the text and tag, the check state and the combo's selected index.
        Serialization.Save("form.bin", text, check, combo)

        text.Text = "" : check.Checked = False : combo.SelectedIndex = 0
        Serialization.Restore("form.bin", text, check, combo)
        Assert.Equal("saved", text.Text)
        Assert.Equal("tag", text.Tag)
        Assert.True(check.Checked)
        Assert.Equal(2, combo.SelectedIndex)

        ' When the file cannot be read, Restore leaves the controls as they are and does not
        ' raise.
        File.WriteAllText(Path.Combine(Serialization.SerializationFolder, "7", "form.bin"), "damaged")
        Serialization.Restore("form.bin", text, check, combo)
        Assert.Equal("saved", text.Text)

        ' The maximized form is saved next to a normal one, which must get back its own size and
        ' location.
        Using maximized As New Form() With {.WindowState = FormWindowState.Maximized},
              following As New Form() With {.StartPosition = FormStartPosition.Manual, .Size = New Size(300, 200), .Location = New Point(10, 20)}
            Serialization.Save("form.bin", maximized, following)
            following.Size = New Size(250, 150) : following.Location = New Point(0, 0)
            Serialization.Restore("form.bin", maximized, following)
            Assert.Equal(New Size(300, 200), following.Size)
            Assert.Equal(New Point(10, 20), following.Location)
        End Using

        ' Delete(7) empties folder 7 and returns True, while Delete(8) has nothing to delete and
        ' returns False.
        Assert.True(Serialization.Delete(7))
        Assert.Empty(Directory.GetFiles(Path.Combine(Serialization.SerializationFolder, "7")))
        Assert.Equal(New Double() {100, -1}, percents.ToArray())
        Assert.False(Serialization.Delete(8))

        ' With serialization disabled, Save writes nothing.
        Serialization.IsSerializationEnabled = False
        Serialization.Save("off.bin", text)
        Assert.False(File.Exists(Path.Combine(Serialization.SerializationFolder, "7", "off.bin")))
    End Sub

    <Fact>
    Public Sub MeasureAndDpiUseTheGraphics()
        Using bmp As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(bmp), fnt As New Font(FontFamily.GenericSansSerif, 10)
            ' An empty string measures 0, and a longer string measures wider than a shorter one.
            Assert.Equal(0, MIMeasureString(g, "", fnt))
            Dim shortWidth As Integer = MIMeasureString(g, "Hi", fnt)
            Assert.True(shortWidth > 1)
            Assert.True(MIMeasureString(g, "Hi there, all", fnt) > shortWidth)
            InitDpi(g)
            ' The ratios are the device DPI divided by 96.
            Assert.Equal(g.DpiX / 96, DpiXRatio)
            Assert.Equal(g.DpiY / 96, DpiYRatio)
        End Using
    End Sub

    <Fact>
    Public Sub WriteMenuItemsListsEveryItemOnce()
        Dim saved As String = Environment.CurrentDirectory
        ' WriteMenuItems writes Menus.txt to the current directory, so the test points it at a
        ' temporary folder and restores the directory afterwards.
        Environment.CurrentDirectory = CryptoTests.TempFolder()
        Try
            Dim fileItem As New MenuItem("File", New MenuItem() {New MenuItem("Open"), New MenuItem("-")})
            WriteMenuItems(New MainMenu(New MenuItem() {fileItem, New MenuItem("Edit")}))
            ' Items come depth-first, with a submenu's items right after it, and the "-" separator
            ' is left out.
            Assert.Equal(New String() {"File", "Open", "Edit"}, File.ReadAllLines("Menus.txt"))
        Finally
            Environment.CurrentDirectory = saved
        End Try
    End Sub

    <Fact>
    Public Sub BusySwitchesTheCursorAndDoEventsKeepsIt()
        Busy(True)
        Assert.Same(Cursors.WaitCursor, Cursor.Current)
        DoEvents()
        ' DoEvents does not reset the wait cursor that Busy(True) set.
        Assert.Same(Cursors.WaitCursor, Cursor.Current)
        Busy(False)
        Assert.Same(Cursors.Arrow, Cursor.Current)
    End Sub
End Class
