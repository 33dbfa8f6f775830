' Shared definitions and helpers for the rest of the application: enumerations and value-type
' records for nomenclatures, stock operations, payments and reports, plus process-wide fields and
' delegate slots that other modules fill and read. The helpers cover barcode-scanner detection
' from keystroke timing, rounding and invariant number parsing, stripping or escaping characters
' for SQL and RowFilter text, replacing one clause of a SQL statement, a small arithmetic
' evaluator, grouping a DataTable, tearing down DataSets and tables, disk and OS queries, and a
' raw SMTP sender. Most helpers send their failures to WriteError, which appends a block to a log
' file under AppPath. InitDpi has to run before the DPI ratios are read. BlockData keeps its value
' only in the encrypted form held in d_prm.
Imports System.Text
Imports System.IO
Imports System.Threading
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Drawing
Imports CrystalDecisions.Shared
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Globalization

''' <summary>
''' Module members are shared and reachable without qualification. Its fields, and the Static locals
''' inside its functions, are process-wide state, so every form sees the same DPI ratios, AppPath,
''' delegate slots and barcode buffers.
''' </summary>
Public Module CommonModule
#Region " Declarations "
#Region " Constants "
    ''' <summary>
    ''' Reference resolution that InitDpi divides the device DPI by; a 120 DPI device gives a ratio
    ''' of 1.25.
    ''' </summary>
    Public Const DefaultDpiX As Single = 96.0!
    Public Const DefaultDpiY As Single = 96.0!
    ''' <summary>
    ''' Format string that shows one digit after the decimal point, the same count as
    ''' DiscountDecimalPlaces below.
    ''' </summary>
    Public Const DiscountFormat As String = "0.0"
    Public Const DiscountDecimalPlaces As Integer = 1
    Public Const DefaultLot As String = "NA"

    ''' <summary>
    ''' Windows message posted for a translated character key.
    ''' </summary>
    Public Const WM_CHAR As Integer = &H102 '258

    Public Const ExcelDocumentsFolder As String = "Templates"
    Public Const ExcelTempFileName As String = "~tmpxls.xls"
    Public Const UsersReportsFolder As String = "UsersReports"
#End Region

#Region " Enumerations "
    'Оод. тип стока - стандартна (01) или акцизна (20)
    Public Enum GoodType
        Standard = 0
        Excise = 1
    End Enum

    ' Филтър за определяне от коя цена брой е точен по стойност
    Public Enum DiscountedPrice
        PriceIn = 0
        PriceOut = 1
        NoDiscount = 2
    End Enum

    Public Enum LotMethod
        FIFO = 0            ' Първа Входна - Първа Изходна
        LIFO                ' Последна Входна - Първа Изходна
        Choice              ' Партида по Избор
    End Enum

    'Ценови групи, които биха могли да бъдат асоциирани със
    'фирма или клиент.
    Public Enum GoodPriceGroup
        WholeSalePrice = 0
        RetailPrice = 1
        PriceGroup1 = 2
        PriceGroup2 = 3
        PriceGroup3 = 4
        PriceGroup4 = 5
        PriceGroup5 = 6
        PriceGroup6 = 7
        PriceGroup7 = 8
        PriceGroup8 = 9
        NotSet = 10
        LastPrice = 11
    End Enum

    'Указва дебитно или кредитно каква стойност да се подаде
    Public Enum PaymentMode
        ''' <summary>
        ''' The values are -1 and +1 rather than 0 and 1, so a mode can serve as a sign factor: 50 *
        ''' Debt is -50.
        ''' </summary>
        Debt = -1
        Paid = 1
    End Enum

    ''' <summary>
    ''' Byte-backed; the members after NoPrint take 1, 2 and 3 in declaration order.
    ''' </summary>
    Public Enum PrintAction As Byte
        NoPrint = 0
        Print
        Preview
        Cancel
    End Enum

    'Връща признак за тип на ccнasявка
    Public Enum ColumnNavType
        NoEdit = 0
        Edit = 1
        Nomenclature = 2
    End Enum

    ''' <summary>
    ''' Income is -1 and Outcome +1. OP_GetOperationSign returns plain integers and does not use
    ''' this enum.
    ''' </summary>
    Public Enum OperationSign
        Income = -1
        Outcome = 1
        Neutral = 0
    End Enum

    Public Enum ConsignationAccountingTypes As Byte
        BySellGoods = 0
        ByRestGoods = 1
    End Enum

    'Дефинира типа на партньора - фирма, клиент
    Public Enum PartnerType
        ''' <summary>
        ''' All is 0, so a PartnerType field left at its default means All.
        ''' </summary>
        All = 0
        Supplier
        Customer
    End Enum

    'Потребителско ниво
    Public Enum UserLevel
        ''' <summary>
        ''' Levels rise in numeric order from User 0 to Service 4, so a test such as level &gt;=
        ''' Chief covers Chief, Admin, Owner and Service.
        ''' </summary>
        User = 0
        Chief = 1
        Admin = 2
        Owner = 3
        Service = 4
    End Enum

    ''' <summary>
    ''' Drives GetCultureName's lookup; a value outside these nine falls back to Bulgarian there.
    ''' </summary>
    Public Enum TLanguage As Byte
        Bulgarian = 0
        English
        German
        Russian
        Turkish
        Albanian
        Serbian
        Romanian
        Greek
    End Enum

    Public Enum TCountry As Integer
        Bulgaria = 0
        Russia
        Kenya
        Romania
        Malta
        Greece
        Cyprus
    End Enum

    Public Enum TPaymentType As Byte
        ''' <summary>
        ''' Starts at 1, so a TPaymentType left at its default of 0 matches no member.
        ''' </summary>
        Cash = 1
        Bank
        Card
        Other
    End Enum

    'Типове документи
    Public Enum TOperType As Byte
        ''' <summary>
        ''' A member without an explicit value takes the previous value plus one, so Delivery is 1
        ''' and AdvancePayment 36. Inserting a member renumbers every later one, while Invoice stays
        ''' fixed at 101. As a Byte enum, no value may exceed 255.
        ''' </summary>
        NonValid = 0
        Delivery
        Sale
        Waste
        Revision
        ProduceIn
        ProduceOut
        TransferIn
        TransferOut
        TradeObject
        TouchScreen
        WriteOut
        Request
        Offer
        Proform
        ConsigGive
        ConsigAccounting
        ConsigReturn
        ConsigTake
        Order
        RecipeIn
        RecipeOut
        ComplexRecipeIn
        ComplexRecipeOut
        ComplexProduceIn
        ComplexProduceOut
        DebitNote
        CreditNote
        Guarantee
        PackingRecipeIn
        PackingRecipeOut
        PackingGive
        PackingReturn
        RestaurantOrder
        Refund
        RefundToSupplier
        AdvancePayment

        Invoice = 101
    End Enum

    <Flags()> _
    Public Enum OperationAttributes
        HasPayment = 1
        CheckForZeroQtty = 2
        CheckForNegativeQtty = 4
        CheckForValidDiscount = 8
        DoNotShowGoods = 16
    End Enum

    Public Enum OperationResult
        OK
        NetworkError
        Exception
        Cancel
    End Enum

    Public Enum TOperationState
        Add
        Edit
        Transform
        Import
        Consignation
    End Enum

#Region " Reports "

    ''' <summary>
    ''' Byte-backed. The VAT variants start at 100, so DebitNoticeWithVat is 101 and ProformInvoice
    ''' 106, apart from the plain codes 0 to 2.
    ''' </summary>
    Public Enum TDocumentType As Byte
        Invoice = 0
        DebitNote = 1
        CreditNote = 2
        InvoiceWithVat = 100
        DebitNoticeWithVat
        CreditNoticeWithVat
        InvoiceWithoutVAT
        DebitNoticeWithoutVAT
        CreditNoticeWithoutVAT
        ProformInvoice
    End Enum

    ''' <summary>
    ''' Values count up from Sales at 0 in declaration order, so adding a member anywhere but the
    ''' end shifts the number of every report after it.
    ''' </summary>
    Public Enum ReportType
        Sales                          ' Extend SalesOperCreate, SalesOperWithGoodsCreate
        Deliveries                     ' Extend DeliveriesOperCreate 'OperCreate
        Transfers                      ' Extend DeliveriesOperCreate 'OperCreate
        Wastes                         ' Extend TSTOperCreate
        WriteOuts                      ' Extend WriteOutOperCreate
        Revisions                      ' Extend RevisionOperCreate
        Consigments                    ' Extend ConsigGiveOperCreate
        ConsigmentsFlow                ' Extend ConsigGiveFlowOperCreate
        Orders                         ' Extend OrdersOperCreate
        Offers                         ' Extend DeliveriesOperCreate
        Proforms                       ' Extend DeliveriesOperCreate
        Requests                       ' Extend DeliveriesOperCreate
        Partners
        Goods                          ' Extend EditGoods
        Users
        Objects
        Currencies
        GoodsMoves
        PrivatesReports
        GoodsQtty
        GoodsAvailable
        GoodsList                      ' Extend SalesList
        GoodsInvoice                   ' Extend InvoiceOperCreate
        SalesDeliveriesByGoods
        OperationsPeriod
        GoodProfit
        GoodSaleValue
        GoodSaleQtty
        GoodMinQtty
        GoodOperations                 ' Extend
        MinQtty
        PartnersSales
        PartnersDeliveries
        ParnersByProfit
        PartnersByTurnover
        ObjectsSales
        ObjectsDeliveries
        ObjectsByProfit
        ObjectsByTurnover
        UsersSales
        UsersDeliveries
        UsersByProfit
        UsersByTurnover
        SalesBySum
        DeliveriesBySum
        PublishedInvoices
        ReceivedInvoices
        PaymentsByDocuments
        PaymentsChronology
        PaymentsByPartners
        Incomes                       ' Extend OperCreate
        AllOperations                 ' Extend SaleOperCreate
        Production                    ' Extend OperCreate
        Recipe
        ComplexProduction
        ComplexRecipe
        Guarantees
        DueByConsignators
        OperationsGrouping
        GoodsBalance
        DebitNotes
        CreditNotes
        DebitNotesOper                ' Extend DebitOperCreate
        CreditNotesOper               ' Extend CreditOperCreate
        GoodsBalanceNEW
        Owners
        PaymentsDates
        CashBook
        AdvancePayment
        TransferGrouping
        Refunds
        Transformation
        ECRReceipt
    End Enum

    Public Enum ReportResultsCommands
        None = 0
        EditSelectedDocument = 1
        CreateOperationFromSelection = 2
    End Enum

    Public Enum ResultViewType
        GridView = 0
        CrystalView = 1
    End Enum
#End Region

    ''' <summary>
    ''' Selects the WMI property GetDiskSpace reads: Free reads FreeSpace and Total reads Size.
    ''' </summary>
    Public Enum DiskSpace As Byte
        Free = 0
        Total
    End Enum


#Region " Start Form declarations "
    Public Enum CheckUserOperation
        Login = 0
        Change
    End Enum

    Public Enum OperatorLockMode
        None = 0
        OperatorOnly
        OperatorAndLocation
    End Enum

#End Region

#End Region

#Region " Structures "
#Region " Nomenclatures "
    ''' <summary>
    ''' Like every Structure in this module, this is a value type: assigning it or passing it ByVal
    ''' copies all fields, and its String fields start as Nothing rather than empty.
    ''' </summary>
    Public Structure TGroup
        Public ID As Integer
        Public Code As String
        Public Name As String
    End Structure

    Public Structure TVATGroup
        Public ID As Integer
        Public Code As String
        Public Name As String
        Public VATValue As Double
    End Structure

    Public Structure TUser
        Public ID As Integer
        Public Code As String
        Public Name As String
        Public DisplayName As String
        Public Password As String
        Public UserLevel As UserLevel
        Public IsVeryUsed As Boolean
        Public GroupID As Integer

        'Поле за номер на потребителска карта.
        Public CardNumber As String
        Public Disabled As Boolean
    End Structure

    Public Structure TPartner
        Public ID As Integer
        Public Code As String
        Public Company As String
        Public MOL As String
        Public City As String
        Public Address As String
        Public Phone As String
        Public Fax As String
        Public email As String
        Public TaxNo As String
        Public Bulstat As String
        Public BankName As String
        Public BankCode As String
        Public BankAcct As String
        Public BankVATAcct As String
        ''' <summary>
        ''' Left unset, this is WholeSalePrice (0), not NotSet.
        ''' </summary>
        Public PriceGroup As GoodPriceGroup
        Public Discount As Double
        ''' <summary>
        ''' Left unset, this is All (0).
        ''' </summary>
        Public Type As PartnerType
        Public IsVeryUsed As Boolean
        Public [Search] As String
        Public GroupID As Integer 'FK for real table
        Public CardNumber As String
        Public Disabled As Boolean
        Public DisplayCompany As String
        Public DisplayMOL As String
        Public DisplayCity As String
        Public DisplayAddress As String
        Public DisplayPhone As String
        '----- used in cash book ----------
        Public Note1 As String
        Public Note2 As String
        '----------------------------------
    End Structure

    Public Structure TGood
        Public ID As Integer
        Public Code As String
        Public BarCode1 As String
        Public BarCode2 As String
        Public BarCode3 As String
        Public Catalog1 As String
        Public Catalog2 As String
        Public Catalog3 As String
        Public Name As String
        Public DisplayName As String
        Public Measure1 As String
        Public Measure2 As String
        Public Ratio As Double
        Public PriceIn As Double
        Public PriceOut1 As Double
        Public PriceOut2 As Double
        Public PriceOut3 As Double
        Public PriceOut4 As Double
        Public PriceOut5 As Double
        Public PriceOut6 As Double
        Public PriceOut7 As Double
        Public PriceOut8 As Double
        Public PriceOut9 As Double
        Public PriceOut10 As Double
        Public PriceOut As Double
        Public Qtty As Double
        Public MinQtty As Double
        Public NominalQtty As Double
        Public WeightQtty As Double
        Public Description As String
        ''' <summary>
        ''' Left unset, this is Standard (0).
        ''' </summary>
        Public Type As GoodType
        Public IsRecipe As Boolean
        Public VATGroupID As Integer
        Public VATValue As Double
        Public IsVeryUsed As Boolean
        Public [Search] As String
        Public GroupID As Integer 'FK to real table
        Public Discontinued As Boolean
    End Structure

    Public Structure TObject
        Public ID As Integer
        Public Code As String
        Public Name As String
        Public DisplayName As String
        Public PriceGroup As GoodPriceGroup
        Public IsVeryUsed As Boolean
        Public GroupID As Integer  ' FK for real table
        Public Disabled As Boolean
    End Structure

    Public Structure TObjectRegistration
        Public ID As Integer
        Public Code As String
        Public Company As String
        Public MOL As String
        Public City As String
        Public Address As String
        Public Phone As String
        Public Fax As String
        Public email As String
        Public TaxNo As String
        Public Bulstat As String
        Public BankName As String
        Public BankCode As String
        Public BankAcct As String
        Public BankVATAcct As String
        Public IsDefault As Boolean
        Public Note1 As String
        Public Note2 As String
    End Structure

    Public Structure TCurrency
        Public ID As Integer
        Public Currency As String
        Public Description As String
        Public ExchangeRate As Double
        Public Deleted As Boolean
    End Structure

    ''' <summary>
    ''' One validation finding: the grid row, the column name and the message text.
    ''' </summary>
    Public Structure TInvalidData
        Public RowIndex As Integer
        Public ColumnName As String
        Public Message As String
    End Structure
#End Region

#Region " CashBook "
    ''' <summary>
    ''' A cash-book entry. OperType takes TExpenceType, where the expense kinds are negative and the
    ''' other kinds count up from 6.
    ''' </summary>
    Public Structure TCashBook
        Public ID As Integer
        Public [Date] As String
        Public [Desc] As String
        Public OperType As TExpenceType
        Public Sign As Integer
        Public Profit As Double
        Public ObjectID As Integer
        Public UserID As Integer
        Public UserRealTime As String
    End Structure

    Public Enum TExpenceType
        ''' <summary>
        ''' Expense kinds run from -1 to -5. NotDefined is 6 and the members after it count up, so
        ''' ProfitOther is 7, ProfitSale 8, ExpenseFuel 9 and ProfitAdvance 10.
        ''' </summary>
        ExpenceDelivery = -1
        ExpenceConsumable = -2
        ExpenceSalary = -3
        ExpenceRent = -4
        ExpenceOther = -5
        NotDefined = 6
        ProfitOther
        ProfitSale
        ExpenseFuel
        'Все още само касов дневник
        ProfitAdvance
    End Enum

#End Region

#Region " Selected Account Details "
    Public Structure SelectedAccountDetails
        Public Acct As Long              'Аналитичен номер от документ по избор
        Public OperType As TOperType     'Тип на аналитичен номер от документ по избор
        Public PartnerID As Integer      'На кой партньор е издаден документ по избор
    End Structure
#End Region

#Region " Operations "
    Public Structure Operation
        Public operType As TOperType
        Public acct As Integer
        Public goodID As Integer
        Public partnerID As Integer
        Public objectID As Integer
        Public operatorID As Long       '* User Identification Micro 2
        Public qtty As Double
        Public sign As Integer
        Public priceIn As Double
        Public priceOut As Double
        Public VATIn As Double
        Public VATOut As Double
        Public discount As Double
        Public currencyID As Integer
        Public [date] As String
        Public lot As String
        Public note As String
        Public srcDocID As Integer

        Public userID As Integer
        Public userRealTime As String
    End Structure

    Public Structure Payment
        Public ID As Integer
        Public Acct As Long              'Аналитичен номер от документ по избор
        Public OperType As TOperType
        Public PartnerID As Integer
        Public DebtSum As Double
        Public PaidSum As Double
        ''' <summary>
        ''' Left unset, this is 0, which is neither Debt nor Paid, so a Payment built without
        ''' setting it has no valid mode.
        ''' </summary>
        Public PaymentMode As PaymentMode
        'User should control format of date before assign them to PaymentDate and EndDate
        Public PaymentDate As DateTime
        Public EndDate As String
        Public PaymentTypeID As Integer
        Public PaymentTypeName As String
        Public TransactionNumber As String
        Public UserID As Integer
        Public UserRealTime As String
    End Structure
#End Region

#Region " Reports "
    Public Structure ReportElement
        Public ID As String
        Public SerializationReportType As String
        Public Name As String
        Public Description As String
        Public SQL As String
        Public colExpresion() As DataColumn
        Public ТaskPaneResultCommands() As ReportResultsCommands
    End Structure

    Public Structure ReportsResultStructure
        Public CommandID As ReportResultsCommands
        Public OperType As TOperType
        Public ReportID As String
        Public DocumentNumber As Integer
        Public ResultTable As ImportOperationTable
    End Structure
#End Region

#Region " OS version "
    ''' <summary>
    ''' Unknown is 0, so GetOSVersion's fallback and an unset value cannot be told apart.
    ''' </summary>
    Public Enum OSVersion As Byte
        Unknown
        Windows95
        Windows98
        Windows98SE
        WindowsMe
        WindowsNT351
        WindowsNT4
        Windows2K
        WindowsXP
        Windows2K3
        Vista
    End Enum
#End Region
#End Region

#Region " Delegates "
    ''' <summary>
    ''' Delegate types for callbacks into the main window; the public fields below hold the
    ''' instances.
    ''' </summary>
    Public Delegate Sub DelegateSetStatus(ByVal Message As String)
    Public Delegate Sub DelegateSetTempStatus(ByVal Message As String)
    Public Delegate Sub DelegateSetPercent(ByVal Perc As Double)
    Public Delegate Sub DelegateCloseActiveForms(ByVal Value As Boolean)
    Public Delegate Sub DelegateShowTouchScreen(ByVal Value As Boolean)
    Public Delegate Function DelegateActiveUser() As Boolean
    Public Delegate Function DelegateMDIParent() As Form
    Public Delegate Sub DelegateApplyConfig()
    Public Delegate Sub DelegateApplySecurity()
    Public Delegate Sub DelegateRefreshOperations(ByVal Nomeclature As TDatabase)
    Public Delegate Sub DelegateCreateOperationFromReportResult(ByVal rptResult As ReportsResultStructure)

    ''' <summary>
    ''' Process-wide callback slots. Each stays Nothing until other code assigns it, and invoking
    ''' one while it is Nothing throws NullReferenceException.
    ''' </summary>
    Public SetMDIStatus As DelegateSetStatus
    Public SetMDITempStatus As DelegateSetTempStatus
    Public SetMDIPercent As DelegateSetPercent
    Public ExitChangeBase As DelegateCloseActiveForms
    Public ShowTouchScreen As DelegateShowTouchScreen
    Public ActiveUserChange As DelegateActiveUser
    Public GetMDIParent As DelegateMDIParent
    Public ApplyConfiguration As DelegateApplyConfig
    Public ApplyUserSecurity As DelegateApplySecurity
    Public RefreshOper As DelegateRefreshOperations
    Public CreateOperationFromReportResult As DelegateCreateOperationFromReportResult
#End Region

#Region " Global members "
    ''' <summary>
    ''' Folder that WriteError and SetHelpKeyword combine file names with. While it is empty,
    ''' Path.Combine returns the bare file name, so the log and the help file resolve against the
    ''' current directory.
    ''' </summary>
    Public AppPath As String = ""

    Public statusBarDate As String
    Public statusBarTag As Date

    ''' <summary>
    ''' Ratios of the screen DPI to 96, written by InitDpi; they are 0 until it runs.
    ''' </summary>
    Public DpiXRatio, DpiYRatio As Single

    ''' <summary>
    ''' Holds BlockData in the form returned by Crypto.EncryptText.
    ''' </summary>
    Private d_prm As String

    ''' <summary>
    ''' Measures the drawn width of txt in pixels for the given Graphics and font. One character
    ''' range covering the whole string is measured inside a 1000 by 1000 layout box, and the right
    ''' edge of its region plus one is returned, rounded to an Integer. Empty text returns 0.
    ''' </summary>
    Public Function MIMeasureString(ByVal g As Graphics, ByVal txt As String, ByVal fnt As Font) As Integer
        Dim strFmt As New StringFormat()         ' StringFormat
        Dim myRanges As CharacterRange() = Nothing            ' Ranges
        Dim rect As New RectangleF(0, 0, 1000, 1000)
        Dim stringRegions As Region() = New Region(1) {}


        'Set measurable character ranges.
        myRanges = New CharacterRange(0) {}
        myRanges(0) = New CharacterRange(0, txt.Length)
        strFmt.SetMeasurableCharacterRanges(myRanges)

        'Calculate length of string
        If txt <> String.Empty Then
            stringRegions = g.MeasureCharacterRanges(txt, fnt, rect, strFmt)
            rect = stringRegions(0).GetBounds(g)
            ' The box starts at 0, so Right equals the width; 57.4 becomes 58.4 and is returned as
            ' 58.
            Return rect.Right + 1
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Sends one plain-text message over a raw SMTP session on port 25. The relay host is resolved,
    ''' and the first address whose socket reports Connected is used. The client then sends EHLO,
    ''' AUTH LOGIN with Base64 credentials, MAIL FROM, RCPT TO, DATA, the message and QUIT,
    ''' receiving one reply before each next step; nothing branches on the reply content. Exceptions
    ''' are logged through WriteError instead of reaching the caller.
    ''' </summary>
    Public Sub SendMailViaPublicServer(ByVal MailFrom As String, ByVal MailTo As String, ByVal Subject As String, ByVal Body As String)
        Dim loSocket As Socket = Nothing

        Dim ipHost As New System.Net.IPHostEntry()
        Dim ascii As Encoding = Encoding.ASCII
        ' 256-byte receive buffer shared by every reply in the session.
        Dim Buffer As Byte() = New Byte(255) {}
        Dim BufRecDat As Byte()
        Dim NumBytesRead As Integer
        Dim SendData As String

        Try
            ipHost = System.Net.Dns.GetHostEntry("smtp.mail-relay.example")
            For Each ipAddress As System.Net.IPAddress In ipHost.AddressList
                Dim ipEndPoint As New System.Net.IPEndPoint(ipAddress, 25)
                Dim tempSocket As New Socket(ipEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                tempSocket.Connect(ipEndPoint)

                If tempSocket.Connected Then
                    loSocket = tempSocket
                    Exit For
                End If
            Next

            ' No address accepted a connection, so the method returns without sending or logging.
            If loSocket Is Nothing Then
                Exit Sub
            End If
            SendData = "EHLO" & vbCrLf
            BufRecDat = ascii.GetBytes(SendData)
            loSocket.Send(BufRecDat)

            SendData = ""
            NumBytesRead = loSocket.Receive(Buffer)
            SendData = ""
            SendData = Encoding.ASCII.GetString(Buffer)

            SendData = "AUTH LOGIN" & vbCrLf
            BufRecDat = ascii.GetBytes(SendData)
            loSocket.Send(BufRecDat)

            NumBytesRead = loSocket.Receive(Buffer)
            SendData = ""
            SendData = Encoding.ASCII.GetString(Buffer)

            ' After AUTH LOGIN the server expects the user name and then the password, each as one
            ' Base64 line, in this order.
            SendData = Base64Encode("<SMTP_USER>") & vbCrLf
            BufRecDat = ascii.GetBytes(SendData)
            loSocket.Send(BufRecDat)
            NumBytesRead = loSocket.Receive(Buffer)
            SendData = ""
            SendData = Encoding.ASCII.GetString(Buffer)

            SendData = Base64Encode("<SMTP_PASSWORD>") & vbCrLf
            BufRecDat = ascii.GetBytes(SendData)
            loSocket.Send(BufRecDat)
            NumBytesRead = loSocket.Receive(Buffer)
            SendData = ""
            SendData = Encoding.ASCII.GetString(Buffer)

            SendData = "MAIL FROM: " & MailFrom & vbCrLf 'From
            BufRecDat = ascii.GetBytes(SendData)
            loSocket.Send(BufRecDat)

            NumBytesRead = loSocket.Receive(Buffer)
            SendData = ""
            SendData = Encoding.ASCII.GetString(Buffer)

            SendData = "RCPT TO: " & MailTo & vbCrLf
            BufRecDat = ascii.GetBytes(SendData)
            loSocket.Send(BufRecDat)

            NumBytesRead = loSocket.Receive(Buffer)
            SendData = ""
            SendData = Encoding.ASCII.GetString(Buffer)

            SendData = "DATA" & vbCrLf
            BufRecDat = ascii.GetBytes(SendData)
            loSocket.Send(BufRecDat)

            NumBytesRead = loSocket.Receive(Buffer)
            SendData = ""
            SendData = Encoding.ASCII.GetString(Buffer)

            '------------------генерация на мейл-----------------------

            SendData = "Subject: " & Subject & vbCrLf & "From: " & MailFrom & vbCrLf & _
                "To: " & MailTo & vbCrLf & vbCrLf

            ' The headers, a blank line and the body are followed by a line holding only a dot,
            ' which ends the DATA section for the server.
            SendData = SendData & Body & vbCrLf & "." & vbCrLf
            BufRecDat = ascii.GetBytes(SendData)
            loSocket.Send(BufRecDat)

            NumBytesRead = loSocket.Receive(Buffer)
            SendData = ""
            SendData = Encoding.ASCII.GetString(Buffer)

            SendData = "QUIT" & vbCrLf
            BufRecDat = ascii.GetBytes(SendData)
            loSocket.Send(BufRecDat)

            NumBytesRead = loSocket.Receive(Buffer)
            SendData = ""
            SendData = Encoding.ASCII.GetString(Buffer)
        Catch ex As Exception
            WriteError(ex, "CommonModule.SendMailViaPublicServer")
        Finally
            ' Runs on a normal end, on the early exit above and after a logged error; loSocket is
            ' Nothing only when no address connected.
            If loSocket IsNot Nothing Then loSocket.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Encodes the string's ASCII bytes as Base64; characters outside ASCII become '?' before
    ''' encoding. Example: "ab" gives "YWI=".
    ''' </summary>
    Public Function Base64Encode(ByVal SorceString As String) As String
        Dim enc As Encoding = Encoding.ASCII
        Dim bytes() As Byte
        bytes = enc.GetBytes(SorceString)
        Dim encodedText As String = Convert.ToBase64String(bytes)
        Return encodedText
    End Function

    ''' <summary>
    ''' Recognises scanner input by timing: characters that arrive quickly are buffered, and Enter
    ''' within the window reports the buffer through BarCode and returns True. Every other call
    ''' returns False and only updates the buffer.
    ''' </summary>
    Public Function BarCodeDetect(ByRef KeyCode As Integer, ByRef BarCode As String) As Boolean
        ' These Static locals persist across calls and are shared by every caller: lttBar is the
        ' tick count at which the current buffer began, and bar holds the characters collected
        ' since then.
        Static lttBar As Integer
        Static bar As String
        Dim BarChar As Char
        Dim CharIsInvalid As Boolean
        Dim MyTemp, MySpeChar As String
        Dim Res As Boolean = False
        Dim I As Integer

        ' The accepted character set: space, the digits, the special characters listed here (Enter
        ' among them) and A to Z, which the loop adds.
        MySpeChar = "?" & Chr(191) & ChrW(16) & Chr(186) & "-" & Chr(13)
        MyTemp = " 0123456789" & MySpeChar
        For I = Asc("A") To Asc("Z")
            MyTemp = MyTemp & Chr(I)
        Next
        BarChar = Chr(KeyCode)
        ' Key code 189 is read as "-" instead of Chr(189).
        If KeyCode = 189 Then BarChar = "-"

        CharIsInvalid = (MyTemp.IndexOf(BarChar) = -1)
        ' A new buffer, holding only this character, starts when more than 500 ms have passed
        ' since the buffer began or when the character is outside the accepted set. lttBar is not
        ' refreshed on later keys, so a whole scan must arrive within 500 ms of its first
        ' character.
        If ((Environment.TickCount - lttBar) > 500 Or CharIsInvalid) Then
            lttBar = Environment.TickCount
            bar = BarChar
        Else
            ' Enter inside the window ends the scan. A buffer of 8 or more characters is reported:
            ' KeyCode becomes 8 for the caller, lttBar is zeroed so the next key starts afresh,
            ' and Chr(16) characters are stripped. A shorter buffer is dropped. Example:
            ' "12345678" followed by Enter within 500 ms returns True with BarCode "12345678".
            If KeyCode = 13 Then
                If bar.Length > 7 Then
                    KeyCode = 8
                    lttBar = 0
                    Res = True
                    BarCode = bar.Replace(ChrW(16), "")
                Else
                    bar = ""
                End If
            Else
                bar &= BarChar
            End If
        End If
        Return Res

    End Function

    ''' <summary>
    ''' A looser variant of BarCodeDetect with its own Static buffer: it has no character filter and
    ''' no minimum length, so any Enter within 500 ms of the buffer's first key reports whatever was
    ''' collected, even a single character. Here too the window is counted from the key that reset
    ''' the buffer, not between keys.
    ''' </summary>
    Public Function IsBarcodeDetected(ByVal keyCode As Integer, ByRef barCode As String) As Boolean
        Static lttBar As Integer
        Static barValid As String
        Dim barChar As Char
        Dim res As Boolean = False

        barChar = Chr(keyCode)
        'Reset buffer if has the time interval between keys is biger than 500 ms
        If ((Environment.TickCount - lttBar) > 500) Then
            lttBar = Environment.TickCount
            barValid = barChar
            'Add the character into the buffer
        Else
            'barCode correction that begins with Chr(16)
            If keyCode = 13 Then
                keyCode = 8
                lttBar = 0
                res = True
                barCode = barValid.Replace(ChrW(16), "")
            Else
                barValid &= barChar
            End If
        End If
        Return res
    End Function


    ''' <summary>
    ''' Maps a TLanguage to a .NET culture name. With shortName only the first two letters are kept,
    ''' so Serbian gives "sr" and Greek "el". Any value outside the enum falls back to "bg-BG".
    ''' </summary>
    Public Function GetCultureName(ByVal language As TLanguage, Optional ByVal shortName As Boolean = False) As String
        Dim cultureName As String = String.Empty

        Select Case language
            Case TLanguage.Bulgarian
                cultureName = "bg-BG"
            Case TLanguage.English
                cultureName = "en-US"
            Case TLanguage.German
                cultureName = "de-DE"
            Case TLanguage.Russian
                cultureName = "ru-RU"
            Case TLanguage.Turkish
                cultureName = "tr-TR"
            Case TLanguage.Albanian
                cultureName = "sq-AL"
            Case TLanguage.Serbian
                cultureName = "sr-Latn-CS"
            Case TLanguage.Romanian
                cultureName = "ro-RO"
            Case TLanguage.Greek
                cultureName = "el-GR"
            Case Else
                cultureName = "bg-BG"
        End Select

        Dim cultureNameLength As Integer = cultureName.Length
        If shortName Then
            cultureNameLength = 2
        End If

        Return cultureName.Substring(0, cultureNameLength)
    End Function

    ' -> Switcher for appointing default cursor
    '*** Creation date:    07.05.2001
    '*** Last update date: 06.07.2004
    '*** Update for .NET
    Public Sub Busy(ByVal Flag As Boolean)
        ' Cursor.Current is process-wide, so the last caller wins. Busy(False) sets the arrow, not
        ' whatever cursor was showing before Busy(True).
        If Flag Then
            If Not (Cursor.Current Is Cursors.WaitCursor) Then
                Cursor.Current = Cursors.WaitCursor
            End If
        Else
            If Not (Cursor.Current Is Cursors.Arrow) Then
                Cursor.Current = Cursors.Arrow
            End If
        End If
    End Sub

    ' -> Do events without reset of cursor
    '*** Update for .NET
    '*** Creation date:    08.06.2001
    '*** Last update date: 06.07.2004

    Public Sub DoEvents()
        ' Pumps pending window messages like Application.DoEvents but restores the previous cursor
        ' if a handled message changed it, so a wait cursor set by Busy survives. givePrecedence
        ' calls this on every pass.
        Dim MyCursor As Cursor = Cursor.Current

        Application.DoEvents()
        If Not (MyCursor Is Cursor.Current) Then Cursor.Current = MyCursor
    End Sub
    ' -> Get total/available disk space for required letter
    Public Function GetDiskSpace(ByVal DrvLetter As String, ByVal Mode As DiskSpace) As Double
        ' Only the first character of DrvLetter is used, so "C:\" and "C" both query drive C. WMI
        ' reports bytes, which are divided by 1024 twice to give megabytes: 2147483648 bytes
        ' returns 2048. There is no error handling here, so a drive that WMI cannot find raises
        ' from mDisk.Get to the caller.
        If DrvLetter <> "" Then DrvLetter = DrvLetter.Substring(0, 1)

        Dim mDisk As New Management.ManagementObject("win32_logicaldisk.deviceid=""" & DrvLetter & ":""")
        Dim mDiskFree As Double

        mDisk.Get()
        Select Case Mode
            Case CommonModule.DiskSpace.Free
                mDiskFree = Convert.ToDouble(mDisk("FreeSpace")) / 1024 / 1024

            Case CommonModule.DiskSpace.Total
                mDiskFree = Convert.ToDouble(mDisk("Size")) / 1024 / 1024
        End Select

        Return mDiskFree
    End Function

    ''' <summary>
    ''' Collapses tbl into one row per distinct combination of groupCols. SumCol is added up, and
    ''' every other column keeps the value from the last row seen for that group. A temporary
    ''' primary key on the group columns lets Rows.Contains and Rows.Find locate a group; it is
    ''' removed before returning. Example: rows (A,5), (B,2), (A,3), grouped on the first column and
    ''' summed on the second, give (A,8) and (B,2). tbl itself is not changed.
    ''' </summary>
    Public Function GetGroupedTable(ByRef tbl As DataTable, ByVal groupCols() As String, ByVal SumCol As DataColumn) As DataTable
        Dim values As New ArrayList
        Dim cols As New ArrayList
        Dim dr As DataRow
        Dim result As DataTable

        result = tbl.Clone

        Try
            Dim groupCol As String
            result.Clear()

            For Each groupCol In groupCols
                cols.Add(result.Columns(groupCol))
            Next

            ' Setting the key also stops these columns from allowing DBNull, so a source row with
            ' a null group value throws, and grouping ends in the Catch.
            result.PrimaryKey = CType(cols.ToArray(GetType(DataColumn)), DataColumn())

            Dim row As DataRow
            Dim ind As Integer
            Dim colInd As Integer
            For Each row In tbl.Rows
                values.Clear()
                For ind = 0 To groupCols.GetLength(0) - 1
                    values.Add(row(groupCols(ind)))
                Next
                ' values holds the key in groupCols order, the same order used for PrimaryKey, as
                ' Contains and Find require.
                If Not result.Rows.Contains(values.ToArray) Then
                    dr = result.NewRow
                    ' A new group copies the row by column position; Clone keeps the column order,
                    ' so positions line up.
                    For colInd = 0 To tbl.Columns.Count - 1
                        dr(colInd) = row(colInd)
                    Next

                    result.Rows.Add(dr)
                Else
                    dr = result.Rows.Find(values.ToArray)
                    For colInd = 0 To result.Columns.Count - 1
                        If result.Columns(colInd).ColumnName = SumCol.ColumnName Then
                            ' Late-bound addition of the stored and incoming SumCol values; the
                            ' other columns are overwritten by the current row.
                            dr(result.Columns(colInd).ColumnName) = dr(result.Columns(colInd).ColumnName) + row(result.Columns(colInd).ColumnName)
                        Else
                            dr(result.Columns(colInd).ColumnName) = row(result.Columns(colInd).ColumnName)
                        End If
                    Next
                End If
            Next
            result.PrimaryKey = Nothing
        Catch exeptEnd As Exception
            ' Any failure ends grouping. It is logged, and the rows grouped so far are returned
            ' without the temporary key.
            WriteError(exeptEnd, "CommonModule.GetGroupedTable")
            result.PrimaryKey = Nothing
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns +1 for Delivery, Revision, ProduceOut, TransferIn, ConsigReturn and ConsigTake.
    ''' Returns -1 for Sale, Waste, WriteOut, ProduceIn, TransferOut and ConsigGive. Every other
    ''' type returns 0, including ConsigAccounting, Request, Offer and Invoice.
    ''' </summary>
    Public Function OP_GetOperationSign(ByVal OperType As TOperType) As Integer
        Select Case OperType
            Case TOperType.Delivery
                Return 1
            Case TOperType.Sale
                Return -1
            Case TOperType.Waste, TOperType.WriteOut
                Return -1
            Case TOperType.Revision
                Return 1
            Case TOperType.ProduceIn
                Return -1
            Case TOperType.ProduceOut
                Return 1
            Case TOperType.TransferIn
                Return 1
            Case TOperType.TransferOut
                Return -1
            Case TOperType.ConsigGive
                Return -1
            Case TOperType.ConsigAccounting
                Return 0
            Case TOperType.ConsigReturn
                Return 1
            Case TOperType.ConsigTake
                Return 1
            Case TOperType.Request
                Return 0
            Case TOperType.Offer
                Return 0
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Classifies Environment.OSVersion by platform and version numbers. The Win32Windows family is
    ''' sorted by minor version 0, 10 or 90, with build 2222 marking the second 98 release. The NT
    ''' family is sorted by major and minor version up to 6.0. Anything else, including 6.1 and
    ''' later, returns Unknown. WriteError puts the result in each log entry.
    ''' </summary>
    Public Function GetOSVersion() As OSVersion
        Dim os As OperatingSystem = Environment.OSVersion

        Select Case os.Platform
            Case PlatformID.Win32Windows
                Select Case os.Version.Minor
                    Case 0
                        Return OSVersion.Windows95
                    Case 10
                        If os.Version.Build = 2222 Then
                            Return OSVersion.Windows98SE
                        Else
                            Return OSVersion.Windows98
                        End If
                    Case 90
                        Return OSVersion.WindowsMe
                    Case Else
                        Return OSVersion.Unknown
                End Select
            Case PlatformID.Win32NT
                Select Case os.Version.Major
                    Case 3
                        Return OSVersion.WindowsNT351
                    Case 4
                        Return OSVersion.WindowsNT4
                    Case 5
                        Select Case os.Version.Minor
                            Case 0
                                Return OSVersion.Windows2K
                            Case 1
                                Return OSVersion.WindowsXP
                            Case 2
                                Return OSVersion.Windows2K3
                            Case Else
                                Return OSVersion.Unknown
                        End Select
                    Case 6
                        Select Case os.Version.Minor
                            Case 0
                                Return OSVersion.Vista
                            Case Else
                                Return OSVersion.Unknown
                        End Select
                    Case Else
                        Return OSVersion.Unknown
                End Select
            Case Else
                Return OSVersion.Unknown
        End Select
    End Function

    Public Function GetResStringWithParams(ByVal ResourceString As String, ByVal ParamArray Parameters() As String) As String
        ' Replaces %1 with the first parameter, %2 with the second and so on; with no parameters
        ' the loop does not run. Example: ("Saved %1 of %2", "3", "5") gives "Saved 3 of 5".
        For i As Integer = 1 To Parameters.GetUpperBound(0) + 1
            ResourceString = ResourceString.Replace("%" & i.ToString, Parameters(i - 1))
        Next

        Return ResourceString
    End Function


    '########################################################################
    '
    ' MIRound
    '
    ' Purpose:
    '   Описание на алгоритъм за закръгляне
    ' Input:
    '   Number - Число което трябва да бъде закръглено
    '   NumDigitsAfterDecimal - Брой цифри след десетичния знак
    '
    ' History:
    '   03.06.2003 - Created
    '########################################################################
    Public Function MIRound(ByVal Number As Double, Optional ByVal NumDigitsAfterDecimal As Integer = 0) As Double
        ' Rounds half away from zero. The number is scaled by 10^digits, half its sign is added,
        ' the fraction is truncated toward zero and the scale is divided out. Example: 1.25 with
        ' one digit becomes 12.5 + 0.5 = 13, then 1.3, and -1.25 gives -1.3. A negative digit
        ' count rounds to tens, hundreds and so on: 1234 with -2 gives 1200.
        Return Fix(Number * (10 ^ NumDigitsAfterDecimal) + 0.5 * System.Math.Sign(Number)) / (10 ^ NumDigitsAfterDecimal)
    End Function

    ''' <summary>
    ''' Parses with the invariant culture and any number style, so regional settings do not matter:
    ''' "1,234.5" gives 1234.5, and "1,5" gives 15 because the comma is read as a group separator.
    ''' Returns False, with result set to 0, when the text is not a number.
    ''' </summary>
    Public Function MINumericParse(ByVal s As String, ByRef result As Double) As Boolean
        Return Double.TryParse(s, Globalization.NumberStyles.Any, Globalization.NumberFormatInfo.InvariantInfo, result)
    End Function
    '---------------------------------------------------------------------------------------------
    'Checking if printer is available
    '*** Creation date:    09.07.2004
    Public Function IsPrinterAvailable() As Boolean
        ' Only the list of installed printers is counted; no printer is contacted.
        If PrinterSettings.InstalledPrinters.Count > 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Removes every character listed in KS rather than escaping it, one character at a time;
    ''' "O'Brien &lt;5&gt;" becomes "OBrien 5".
    ''' </summary>
    Public Function QualifySQL(ByVal SQLString As String) As String
        Dim msTmp As String = ""
        Dim msTmp2 As String = ""
        Dim mnTmp As Integer
        Dim KS As String
        KS = "'><#$&{}[]%*"
        For mnTmp = 0 To SQLString.Length - 1
            msTmp2 = SQLString.Substring(mnTmp, 1)
            If KS.IndexOf(msTmp2) <> -1 Then msTmp2 = ""
            msTmp = msTmp & msTmp2
        Next
        Return msTmp
    End Function

    ''' <summary>
    ''' The same as QualifySQL with !, ; and . added to the removed set, so "t.name;" becomes
    ''' "tname".
    ''' </summary>
    Public Function QualifySQLAllias(ByVal SQLString As String) As String
        Dim msTmp As String = ""
        Dim msTmp2 As String = ""
        Dim mnTmp As Integer
        Dim KS As String
        KS = "'><#$&{}[]%*!;."
        For mnTmp = 0 To SQLString.Length - 1
            msTmp2 = SQLString.Substring(mnTmp, 1)
            If KS.IndexOf(msTmp2) <> -1 Then msTmp2 = ""
            msTmp = msTmp & msTmp2
        Next
        Return msTmp
    End Function

    ''' <summary>
    ''' Prepares text for a quoted RowFilter literal: *, % and [ are wrapped in brackets so they
    ''' match literally, and each single quote is doubled. Example: "50% off" gives "50[%] off", and
    ''' "O'Neil" gives "O''Neil".
    ''' </summary>
    Public Function QualifyRowFilter(ByVal filter As String) As String
        Dim res As String = filter

        'Заменя символите % и * с [%] и [*]
        res = Regex.Replace(filter, "([\*])|([\%])|([\[])", "[$1$2$3]")
        'Заменя символ ' с ''
        res = Regex.Replace(res, "([\'])", "'$1")

        Return res
    End Function

    ''' <summary>
    ''' Replaces the body of one clause and keeps the clauses that follow it in Clauses. Returns an
    ''' empty string when SQL or Clause is empty or when Clause is not found. Example: ("select a
    ''' from t where x=1 order by a", "where", "y=2") gives "SELECT a FROM t WHERE y=2 ORDER BY a".
    ''' </summary>
    Public Function ReplaceSQL(ByVal SQL As String, ByVal Clause As String, ByVal ReplStr As String) As String
        'Array for commmand order 
        Dim Clauses As String() = {"SELECT", "FROM", "LEFT JOIN", "RIGHT JOIN", "WHERE", "GROUP BY", "ORDER BY"}
        Dim l, i, p2 As Integer
        Dim msSql As String

        If (SQL = "") Or (Clause = "") Then Return ""
        Clause = Clause.ToUpperInvariant
        msSql = SQL.ToUpperInvariant

        ' Puts each listed keyword found in the upper-cased copy into upper case in SQL, so the
        ' later IndexOf calls can search case-sensitively. Only the first position of each keyword
        ' is looked up, and Replace then changes every occurrence of that same original-case text.
        For i = 0 To Clauses.Length - 1
            p2 = msSql.IndexOf(Clauses(i))
            If p2 > -1 Then
                SQL = SQL.Replace(SQL.Substring(p2, Clauses(i).Length), Clauses(i))
            End If
        Next i
        l = 0
        ' Finds Clause's index in Clauses. A clause that is not in the list leaves l at the last
        ' entry, ORDER BY, so nothing after it is kept.
        While Not (Clause = Clauses(l)) And (l < Clauses.Length - 1)
            l = l + 1
        End While
        If (l > Clauses.Length - 1) Then Return ""
        p2 = SQL.IndexOf(Clause)
        If p2 < 0 Then Return ""
        ' With a replacement, the keyword stays and only its body is replaced. With an empty
        ' ReplStr the keyword goes too, so the summary's example with "" gives "SELECT a FROM t
        ' ORDER BY a".
        If ReplStr <> "" Then p2 = p2 + Clause.Length

        i = SQL.Length
        ' The first later clause found in SQL starts the tail msSql below, which is kept. When none
        ' is found, i stays at SQL.Length and the tail is empty.
        For l = (l + 1) To (Clauses.Length - 1)
            i = SQL.IndexOf(Clauses(l))
            If i < 0 Then i = SQL.Length
            If i <> SQL.Length Then Exit For
        Next

        ' A later clause found at or before the cut point gives an empty result.
        If i <= p2 Then Return ""
        msSql = SQL.Substring(i, SQL.Length - i)
        Return SQL.Substring(0, p2) + " " + ReplStr + " " + msSql
    End Function

    '*** Method: -
    '*** Purpose:         Discounted rounding
    '***                  Specifies discounted rounding method and the number of decimal places 
    '*** Parameters:      Digits - Specifies the amount of characters following the decimal place that should be displayed. 
    '*** Created on:      08.08.2006
    Public Function DiscountRounding(ByVal Digits As Integer) As RoundingFormat
        ' Maps a count of decimal places from 0 to 6 to the Crystal Reports rounding setting of
        ' the same precision. Any other count falls out of the Select and returns RoundingFormat's
        ' zero value.
        Select Case Digits
            Case 0 : Return RoundingFormat.RoundToUnit
            Case 1 : Return RoundingFormat.RoundToTenth
            Case 2 : Return RoundingFormat.RoundToHundredth
            Case 3 : Return RoundingFormat.RoundToThousandth
            Case 4 : Return RoundingFormat.RoundToTenThousandth
            Case 5 : Return RoundingFormat.RoundToHundredThousandth
            Case 6 : Return RoundingFormat.RoundToMillionth
        End Select
    End Function

    '*** Method:          SystemDTFI
    '*** Purpose:         Gets the date settings from system (Control Panel - Regional and Language Options - Date) and returns a instance, which has
    '*** Parameters:      -
    '*** Returns:         System.Globalization.DateTimeFormatInfo
    '*** Created on:      07.08.2006
    Public Function SystemDTFI() As System.Globalization.DateTimeFormatInfo
        ' Reads the current thread's UI culture, not the operating system settings, so changing
        ' CurrentUICulture changes the formats returned.
        Return System.Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat
    End Function

    ''' <summary>
    ''' Builds a copy of s in which each character ordered between "А" and "я" is replaced by the
    ''' character whose Asc code is 64 lower; all other characters are kept. Asc and Chr work in the
    ''' system ANSI code page, so the result follows that code page.
    ''' </summary>
    Public Function Xlat(ByVal s As String) As String
        Dim i As Integer
        Dim Str As String
        Dim Temp As String
        Temp = ""
        For i = 0 To s.Length - 1
            Str = s.Substring(i, 1)
            If (Str >= "А" And Str <= "я") Then
                Temp = Temp & Chr(Asc(Str) - 64)
            Else
                Temp = Temp & Str
            End If
        Next i
        Xlat = Temp
    End Function
    '*** Method:          Public Sub WriteError
    '*** Purpose:         Generation and write into the log file of the error message 
    '*** Parameters:      Ex - оbject exception 
    '***                  Method - error calling method 
    '*** Creation date:   30.07.2004
    Public Sub WriteError(ByVal Ex As Exception, ByVal Method As String)
        Dim MyAss As String = New Uri(GetType(CommonModule).Assembly.CodeBase).LocalPath
        Dim ass As AssemblyName = AssemblyName.GetAssemblyName(MyAss)
        Dim AssInfo As String = ""

        AssInfo = AssInfo & " " & ass.Version.Major.ToString()
        AssInfo = AssInfo & "." & ass.Version.Minor.ToString("00")
        AssInfo = AssInfo & "." & ass.Version.Build.ToString("000") & " "
        AssInfo = AssInfo & "(Build " & ass.Version.Revision.ToString() & ")"

        'Error message
        Dim msg As String = ""

        msg = msg + "User OS Version: " + GetOSVersion.ToString + vbNewLine
        msg = msg + "Date & Time: " + Format(Now, "dd.MM.yyyy HH:mm:ss") + vbNewLine
        msg = msg + "Build version: " + AssInfo + vbNewLine
        ' The module name comes from the method that threw, through the exception's TargetSite.
        msg = msg + "Module name: " + Ex.TargetSite.ReflectedType.Module.Name + vbNewLine
        msg = msg + "Method name: " + Method + vbNewLine
        msg = msg + "Exception: " + Ex.Message.ToString + vbNewLine
        msg = msg + StrDup(100, "-") + vbNewLine

        'Определя името на log файла
        Dim mssLogName As String
        Try
            mssLogName = "Telbebex Warehouse.exe"
            ' With no managed entry assembly, the fixed name set above names the log file.
            If Not (Assembly.GetEntryAssembly Is Nothing) Then
                mssLogName = Assembly.GetEntryAssembly.ManifestModule.Name
            End If
            Dim mLog As New StreamWriter(path:=IO.Path.Combine(AppPath, mssLogName & ".Log"), append:=True)
            mLog.WriteLine(msg)
            mLog.Close()
        Catch
        End Try

    End Sub

    '########################################################################
    '* DataDispose - Освобождава ресурсите заети от обект DataSet
    '*
    '* Входни параметри:
    '*     [ByRef] dsDoomed - обект DataTable, чиито ресурси ще бъдат освободени
    '* Входни псевдоними:
    '*     Няма
    '* Изходящи параметри:
    '*     Обект dsDoomed с освободени ресурси
    '* Входни глобални променливи:
    '*     Няма
    '* Променя глобални променливи:
    '*     Няма
    '* Използва други модули:
    '*     Няма
    '* Създаване:
    '*     26.06.2000ж.
    '* Последна модификация:
    '*     24.02.2004ж. - Въведена поддръжка на обработка на грешки
    '########################################################################
    Public Sub DataDispose(ByRef dsDoomed As DataSet)
        ' Each pass disposes the view of Tables(0) and then the table itself. The DataTable
        ' overload removes the table from its DataSet, so the next table moves to index 0 and the
        ' fixed pass count covers every table. The caller's variable becomes Nothing on success;
        ' after a logged error it is left as it was.
        If Not dsDoomed Is Nothing Then
            Try
                Dim i As Integer
                For i = 0 To dsDoomed.Tables.Count - 1
                    dsDoomed.Tables(0).DefaultView.Dispose()
                    DataDispose(dsDoomed.Tables(0))
                Next
                dsDoomed.Clear()
                GC.ReRegisterForFinalize(dsDoomed)
                dsDoomed.Dispose()
                dsDoomed = Nothing
            Catch Ex As Exception
                WriteError(Ex, "DataDispose(DataSet())")
            End Try
        End If
    End Sub

    '########################################################################
    '* DataDispose - Освобождава ресурсите заети от обект DataTable
    '*
    '* Входни параметри:
    '*     [ByRef] dtDoomed - обект DataTable, чиито ресурси ще бъдат освободени
    '* Входни псевдоними:
    '*     Няма
    '* Изходящи параметри:
    '*     Обект dtDoomed с освободени ресурси
    '* Входни глобални променливи:
    '*     Няма
    '* Променя глобални променливи:
    '*     Няма
    '* Използва други модули:
    '*     Няма
    '* Създаване:
    '*     26.06.2001ж.
    '* Последна модификация:
    '*     24.02.2004ж. - Въведена поддръжка на обработка на грешки
    '########################################################################
    Public Sub DataDispose(ByRef dtDoomed As DataTable)
        ' Tears a table down in an order that lets each removal go through. Its DataSet's
        ' relations are cleared first, with the other tables' constraints, then its own rows and
        ' constraints, then the column expressions so that no column depends on another. Each
        ' column then goes through the DataColumn overload, which removes it, hence Columns(0) on
        ' every pass. Last, the table is disposed and detached from its DataSet. Errors are
        ' logged.
        If Not dtDoomed Is Nothing Then
            Try
                'Разрушава релациите между таблиците
                If Not dtDoomed.DataSet Is Nothing Then
                    If dtDoomed.DataSet.Relations.Count > 0 Then
                        dtDoomed.DataSet.Relations.Clear()

                        For Each t As DataTable In dtDoomed.DataSet.Tables
                            If t.TableName <> dtDoomed.TableName Then
                                If t.Constraints.Count > 0 Then t.Constraints.Clear()
                            End If
                        Next
                    End If
                End If

                dtDoomed.Clear()
                If dtDoomed.Constraints.Count > 0 Then dtDoomed.Constraints.Clear()
                Dim i As Integer
                For i = 0 To dtDoomed.Columns.Count - 1
                    dtDoomed.Columns(i).Expression = String.Empty
                Next
                For i = 0 To dtDoomed.Columns.Count - 1
                    DataDispose(dtDoomed.Columns(0))
                Next
                GC.ReRegisterForFinalize(dtDoomed)
                dtDoomed.Dispose()
                If Not dtDoomed.DataSet Is Nothing Then
                    dtDoomed.DataSet.Tables.Remove(dtDoomed)
                End If
            Catch Ex As Exception
                WriteError(Ex, "DataDispose(DataTable(*" & dtDoomed.TableName & "*))")
            End Try
        End If
    End Sub

    '########################################################################
    '* DataDispose - Освобождава ресурсите заети от масива dcDoomed
    '*
    '* Входни параметри:
    '*     [ByRef] dcDoomed() - обекти DataColumn, чиито ресурси ще бъдат
    '*               освободени
    '* Входни псевдоними:
    '*     Няма
    '* Изходящи параметри:
    '*     Масив dcDoomed() с освободени ресурси
    '* Входни глобални променливи:
    '*     Няма
    '* Променя глобални променливи:
    '*     Няма
    '* Използва други модули:
    '*     Няма
    '* Създаване:
    '*     18.09.2002ж.
    '* Последна модификация:
    '*     24.02.2004ж. - Въведена поддръжка на обработка на грешки
    '########################################################################
    Public Sub DataDispose(ByRef dcDoomed() As DataColumn)
        ' Sends each column through the single-column overload, then sets the caller's array
        ' variable to Nothing.
        If Not dcDoomed Is Nothing Then
            Try
                For Each dc As DataColumn In dcDoomed
                    DataDispose(dc)
                Next
                dcDoomed = Nothing
            Catch Ex As Exception
                WriteError(Ex, "DataDispose(DataColumn())")
            End Try
        End If
    End Sub

    '########################################################################
    '* DataDispose - Освобождава ресурсите заети от обект dcDoomed
    '*
    '* Входни параметри:
    '*     [ByRef] dcDoomed - обект DataColumn, чиито ресурси ще бъдат 
    '*               освободени
    '* Входни псевдоними:
    '*     Няма
    '* Изходящи параметри:
    '*     Обект dcDoomed с освободени ресурси
    '* Входни глобални променливи:
    '*     Няма
    '* Променя глобални променливи:
    '*     Няма
    '* Използва други модули:
    '*     Няма
    '* Създаване:
    '*     18.09.2002ж.
    '* Последна модификация:
    '*     24.02.2004ж. - Въведена поддръжка на обработка на грешки
    '########################################################################
    Public Sub DataDispose(ByRef dcDoomed As DataColumn)
        ' Disposes the column and removes it from its table; a column with no table fails at the
        ' removal, and the failure is logged.
        If Not dcDoomed Is Nothing Then
            Try
                GC.ReRegisterForFinalize(dcDoomed)
                dcDoomed.Dispose()
                dcDoomed.Table.Columns.Remove(dcDoomed)
            Catch Ex As Exception
                WriteError(Ex, "DataDispose(DataColumn(*" + dcDoomed.Caption & "*)")
            End Try
        End If
    End Sub

    '########################################################################
    '* DataDispose - Освобождава ресурсите заети от обект DataView
    '*
    '* Входни параметри:
    '*     [ByRef] dvDoomed - обект DataView, чиито ресурси ще бъдат освободени
    '* Входни псевдоними:
    '*     Няма
    '* Изходящи параметри:
    '*     Обект dvDoomed с освободени ресурси
    '* Входни глобални променливи:
    '*     Няма
    '* Променя глобални променливи:
    '*     Няма
    '* Използва други модули:
    '*     Няма
    '* Създаване:
    '*     02.04.2001ж.
    '* Последна модификация:
    '*     02.04.2001ж. - Създаване
    '########################################################################
    Public Sub DataDispose(ByRef dvDoomed As DataView)
        ' Disposes the view only; unlike the other overloads it has no error handling and does not
        ' clear the caller's variable.
        If Not dvDoomed Is Nothing Then
            GC.ReRegisterForFinalize(dvDoomed)
            dvDoomed.Dispose()
        End If
    End Sub

    '*** Method:          Public Sub InitDpi
    '*** Purpose:         Calculate DPI ratio according to standar DPI value
    '*** Parameters:      Graphics g
    '*** Created on:      06.01.2008
    Public Sub InitDpi(ByVal g As Graphics)
        ' Stores the ratio of the given Graphics' resolution to 96 DPI; a 120 DPI device gives
        ' 1.25 on both axes. Call this before any code reads DpiXRatio or DpiYRatio.
        CommonModule.DpiXRatio = g.DpiX / CommonModule.DefaultDpiX
        CommonModule.DpiYRatio = g.DpiY / CommonModule.DefaultDpiY
    End Sub

    '*** Method:          Public Function CalcString
    '*** Purpose:         Evaluate a string as expression
    '*** Parameters:      Expression
    '*** Created on:      05.04.2008
    Public Function CalcString(ByVal expr As String) As Double
        ' Evaluates arithmetic with + - * / ^ and postfix !, resolving parentheses innermost
        ' first. Example: "2+3*4" gives 14. A ")" with no "(" before it, or a "(" never closed,
        ' returns 0.
        Dim i, j, k As Double
        Dim [Char] As String

        ' This function evaluates the string as a mathematical expression and
        'then returns a value
        expr = Trim(expr)
        If InStr(expr, "(") <> 0 Then
            'scan for parentheses
            j = 1
            ' k remembers the last "(" seen, so the first ")" closes the innermost pair. Its
            ' contents are evaluated and written back with Str, and j restarts from 1 through the
            ' increment below. Example: "(1+2)*3" becomes " 3*3" and then 9. Reaching the end of
            ' the text while a "(" remains returns 0.
            Do While InStr(expr, "(") <> 0
                [Char] = Mid(expr, j, 1)
                If [Char] = "(" Then
                    k = j

                ElseIf [Char] = ")" Then
                    If k = 0 Then
                        Exit Function
                    End If
                    i = j
                    j = Val(givePrecedence(Mid(expr, k + 1, i - k - 1)))
                    ' Str puts a leading space before a non-negative number; GetNumFrom and
                    ' solveFor accept spaces as part of a number.
                    expr = Left(expr, k - 1) & Str(j) & Right(expr, Len(expr) - i)
                    k = 0
                    i = 0
                    j = 0
                ElseIf [Char] = "" Then
                    Exit Function
                End If
                j = j + 1
            Loop
        End If

        If expr <> "" Then
            CalcString = Val(givePrecedence(expr))
        Else
            ' For empty text j is still 0 here, so 0 is returned.
            CalcString = j
        End If

    End Function
    ''' <summary>
    ''' Rewrites the expression one operation per pass, choosing the operator in a fixed order:
    ''' factorial, power, division, multiplication, then addition and subtraction. So "8/2*3"
    ''' becomes " 4*3" and then " 12". The loop stops when no operator is left or solveFor returns
    ''' empty, which happens when only a signed number remains, as in " -5".
    ''' </summary>
    Private Function givePrecedence(ByVal expr As String) As String
        Dim ans As String = ""
        Do While (InStr(expr, "!") <> 0) Or (InStr(expr, "*") <> 0) Or (InStr(expr, "/") <> 0) Or (InStr(expr, "^") <> 0) Or (InStr(expr, "+") <> 0) Or (InStr(expr, "-") <> 0)
            Call DoEvents()
            If InStr(expr, "!") <> 0 Then
                ans = solveFor("!", expr)
            ElseIf InStr(expr, "^") <> 0 Then
                ans = solveFor("^", expr)
            ElseIf InStr(expr, "/") <> 0 Then
                ans = solveFor("/", expr)
            ElseIf InStr(expr, "*") <> 0 Then
                ans = solveFor("*", expr)
            ElseIf InStr(expr, "+") <> 0 Then
                ans = solveFor("+", expr)
            ElseIf InStr(expr, "-") <> 0 Then
                ans = solveFor("-", expr)
            End If
            If ans = "" Then
                Exit Do
            Else : expr = ans
            End If
        Loop

        Return expr

    End Function
    Private Function solveFor(ByVal sign As String, ByVal expr As String) As String
        Dim i As Integer
        Dim temp As String
        Dim num As String = ""
        Dim bigBegin As Integer = 1
        Dim bigEnd As Integer
        Dim operatorPos As Integer = InStr(expr, sign)

        If (sign <> "!") Then
            ' Addition and subtraction fold from the left. The first number, with any sign, and
            ' the next signed number are combined, and the operator is taken from that number's
            ' sign. So "10-3+2" becomes " 7+2" and then " 9". If the first number is the whole
            ' text, empty is returned.
            If sign = "+" Or sign = "-" Then
                temp = GetNumFrom(1, expr)
                If Len(temp) = Len(expr) Then Return ""
                num = GetNumFrom(Len(temp) + 1, expr)
                If Math.Sign(Val(num)) < 0 Then
                    sign = "-"
                Else
                    sign = "+"
                End If
                operatorPos = InStr(Len(temp), expr, sign)
                bigEnd = Len(temp) + Len(num)
                num = Eval(GetNumFrom(operatorPos + 1, expr), sign, temp)
                expr = Left(expr, bigBegin - 1) & num & Right(expr, Len(expr) - bigEnd)
                Return expr
            End If
        End If
        ' For the other operators, the left operand is collected by scanning back from the
        ' operator over digits, spaces, points and an exponent with its sign; bigBegin marks where
        ' that operand starts.
        For i = operatorPos - 1 To 1 Step -1

            temp = Mid(expr, i, 1)
            If Asc(temp) >= 48 And Asc(temp) <= 58 Or (temp = " ") Or (temp = ".") Or (LCase(temp) = "e") Then
                num = temp & num
            ElseIf (temp = "-" Or temp = "+") And i - 1 > 0 Then
                If Mid(expr, i - 1, 1) = "e" Then
                    num = temp & num
                Else
                    bigBegin = i + 1
                    i = 1
                End If
            Else
                bigBegin = i + 1
                i = 1
            End If
        Next

        If Trim(num) <> "" Then
            If sign = "!" Then
                ' A factorial applies only to a whole number. For any other number the function
                ' returns empty and givePrecedence stops, so Val reads only the leading number.
                If Int(Val(num)) <> Val(num) Then
                Else
                    expr = Left(expr, bigBegin - 1) & Str(fact(Val(num))) & Right(expr, Len(expr) - operatorPos)
                    Return expr
                End If
            Else
                ' bigEnd is the last character of the right operand, so the text from bigBegin to
                ' bigEnd is replaced by the result.
                bigEnd = operatorPos + Len(GetNumFrom(operatorPos + 1, expr))
                num = Eval(GetNumFrom(operatorPos + 1, expr), sign, num)
                expr = Left(expr, bigBegin - 1) & num & Right(expr, Len(expr) - bigEnd)
                Return expr
            End If
        Else
            Return ""
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Reads a number starting at Pos: digits, spaces and points, a sign only before any non-blank
    ''' character, and an "e" followed by its own number, read recursively. Reading stops at the
    ''' first other character, and a Pos past the end gives empty. Example: from position 3 of
    ''' "10-3+2" it returns "-3".
    ''' </summary>
    Private Function GetNumFrom(ByVal Pos As Integer, ByVal expr As String) As String
        Dim num As String = ""
        Dim temp As String
        Dim i As Integer

        If Pos <= Len(expr) Then
            For i = Pos To Len(expr)
                temp = Mid(expr, i, 1)
                If Asc(temp) >= 48 And Asc(temp) <= 58 Or (temp = " ") Or (temp = ".") Or ((temp = "-" Or temp = "+") And Trim(num) = "") Then
                    num = num & temp
                ElseIf LCase(temp) = "e" Then
                    num = num & "E" & GetNumFrom(i + 1, expr)
                    i = Len(expr)
                Else : i = Len(expr)
                End If
            Next
            Return num
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Applies sign with prevExpr as the left operand and temp as the right, both read through Val.
    ''' The result comes back as Str text, with a leading space when it is non-negative; an unknown
    ''' sign gives empty.
    ''' </summary>
    Private Function Eval(ByVal temp As String, ByVal sign As String, ByVal prevExpr As String) As String
        Dim miniSol As String = String.Empty
        Select Case sign
            Case "+"
                miniSol = Str(Val(prevExpr) + Val(temp))
            Case "-"
                miniSol = Str(Val(prevExpr) - Val(temp))
            Case "*"
                miniSol = Str(Val(prevExpr) * Val(temp))
            Case "/"
                miniSol = Str(Val(prevExpr) / Val(temp))
            Case "^"
                miniSol = Str(Val(prevExpr) ^ Val(temp))
            Case Else
                miniSol = String.Empty
        End Select
        Return miniSol
    End Function

    ''' <summary>
    ''' Multiplies 1 through num; 0 or a negative number gives 1, and 5 gives 120.
    ''' </summary>
    Private Function fact(ByVal num As Integer) As Double
        Dim t As Double = 1
        Dim d As Integer = 1

        While d <= num
            t = t * d
            d = d + 1
        End While
        Return t
    End Function

    '*** Method:          DecryptToFile
    '*** Purpose:         Writes decrypted SQL statements into TXT file. Used to check SQL statements when UserLevel <> Service
    '*** Parameters:      stringsToDecrypt - must be passed as SQL statement that user wants to see
    '*** Created on:      18.07.2008
    Public Sub DecryptToFile(ByVal stringsToDecrypt() As Object, ByVal appPath As String)
        ' Overwrites SQLLog.txt in the given folder. Each item is passed through
        ' Crypto.DecryptText and written on its own line, followed by a 60-dash rule. Items are
        ' read as String, so every element must convert to one.
        Dim sqlLog As New StreamWriter(path:=IO.Path.Combine(appPath, "SQLLog.txt"), append:=False)
        Dim stringToDecrypt As String

        For Each stringToDecrypt In stringsToDecrypt
            sqlLog.WriteLine(Crypto.DecryptText(stringToDecrypt))
            sqlLog.WriteLine(StrDup(60, "-"c))
        Next stringToDecrypt

        sqlLog.Close()

    End Sub

    ''' <summary>
    ''' Walks a menu tree depth first, collecting the text of every item except separators, and
    ''' appends the texts to Menus.txt in the current directory. The Static list is shared by the
    ''' recursive calls: each nested call writes and clears what has been collected so far, so each
    ''' text is written once, in menu order, across several appends.
    ''' </summary>
    Public Sub WriteMenuItems(Optional ByVal mainMen As MainMenu = Nothing, Optional ByVal itm As MenuItem = Nothing)
        Static alMenuItems As ArrayList = New ArrayList

        Dim mil As Menu.MenuItemCollection = Nothing

        ' When both arguments are given, mainMen is used.
        If Not IsNothing(mainMen) Then
            mil = mainMen.MenuItems
        ElseIf Not IsNothing(itm) Then
            mil = itm.MenuItems
        End If

        Dim mi As MenuItem

        For Each mi In mil
            If mi.Text <> "-" Then
                alMenuItems.Add(mi.Text)
                If mi.MenuItems.Count > 0 Then
                    WriteMenuItems(Nothing, mi)
                End If
            End If
        Next

        Dim s As String
        Dim stwr As New StreamWriter("Menus.txt", True)
        For Each s In alMenuItems
            stwr.WriteLine(s)
        Next

        stwr.Close()
        alMenuItems.Clear()
    End Sub

    ''' <summary>
    ''' Writes the column names and then every row to the debug output, tab-separated, under a dash
    ''' rule as long as the names plus four characters for each. Afterwards the table goes through
    ''' DataDispose, so its rows, columns and constraints are gone when this returns; pass a copy if
    ''' the caller still needs the data.
    ''' </summary>
    Public Sub PrintTable(ByVal dt As DataTable)
        Dim i As Integer
        Dim maxColWidths As Integer
        Dim dc As DataColumn
        Dim dr As DataRow
        Dim index As Integer

        For Each dc In dt.Columns
            i = i + 1
            maxColWidths += dc.ColumnName.Length + 4
            System.Diagnostics.Debug.Write(dc.ColumnName & vbTab)
        Next
        System.Diagnostics.Debug.WriteLine("")
        System.Diagnostics.Debug.WriteLine(StrDup(maxColWidths, "-"))

        For Each dr In dt.Rows
            For index = 0 To i - 1
                System.Diagnostics.Debug.Write(dr(index) & vbTab & vbTab)
            Next
            System.Diagnostics.Debug.WriteLine("")
        Next

        DataDispose(dt)
    End Sub

    '#################################################################################################
    'Записва във файл c:\testLog.txt заявката за проверка на съдържанието
    '*** Creation date:       08.02.2010
    Public Sub SetLog(ByVal sql As String, ByVal methodName As String)
        ' Appends the time, the method name, the SQL text and a blank line to a fixed file at the
        ' root of drive C.
        Dim sLog As New StreamWriter("C:\testLog.txt", True)
        sLog.WriteLine(Now.ToShortTimeString)
        sLog.WriteLine(methodName)
        sLog.WriteLine(sql)
        sLog.WriteLine()
        sLog.Close()
    End Sub

    '*** Method:          Shared Sub SetHelpKeyword
    '*** Purpose:         Sets provided help keyword and HELP_FILE depending on the current culture
    '*** Created on:      02.05.2008
    '*** Refactored:      28.05.2013
    Public Sub SetHelpKeyword(ByVal ctrl As Control, ByVal keyword As String)
        ' The help file is chosen from the first two letters of the current UI culture name, so
        ' "de-DE" selects help_de.chm in AppPath. The control opens the keyword index at keyword.
        Dim language As String = CultureInfo.CurrentUICulture().Name.Substring(0, 2)
        Dim hlpProv As New System.Windows.Forms.HelpProvider()
        hlpProv.HelpNamespace = Path.Combine(AppPath, "help_" & language & ".chm")
        hlpProv.SetHelpNavigator(ctrl, HelpNavigator.KeywordIndex)
        hlpProv.SetHelpKeyword(ctrl, keyword)
        hlpProv.Dispose()
    End Sub

    '*** Creation date:   09.04.2009
    Public Sub SetHelpKeyword(ByVal ctrl As Control, ByVal keyword As String, ByVal hlpNavigator As HelpNavigator)
        ' The same as the overload above, but the navigator comes from the caller instead of being
        ' the keyword index.
        Dim language As String = CultureInfo.CurrentUICulture().Name.Substring(0, 2)
        Dim hlpProv As New System.Windows.Forms.HelpProvider()
        hlpProv.HelpNamespace = Path.Combine(AppPath, "help_" & language & ".chm")
        hlpProv.SetHelpNavigator(ctrl, hlpNavigator)
        hlpProv.SetHelpKeyword(ctrl, keyword)
        hlpProv.Dispose()
    End Sub

    '*** Method:          Shared Property BlockData
    '*** Purpose:         Holds the block information
    '***                  Used with user codes as parameter for decryption
    '*** Output           [String] - decrypted string containing the block information
    Public Property BlockData() As String
        Get
            ' Each read decrypts d_prm again, so the clear text is rebuilt on every access.
            Return Crypto.DecryptText(d_prm)
        End Get
        Set(ByVal value As String)
            ' Only the encrypted form from Crypto.EncryptText is kept.
            d_prm = Crypto.EncryptText(value)
        End Set
    End Property
#End Region
#End Region

End Module
