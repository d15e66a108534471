' Stand-in for the vendor's status library com.epson.pos.driver: the receipt printer's status monitor,
' written from Program16's Form1 calls only. The monitor opens when the named printer is installed in the
' printing system. The device's state is read from the environment variable STATUSAPI_ASB (ASB flag
' names, comma separated, e.g. "ASB_RECEIPT_END"; default ASB_PRINT_SUCCESS) and reported once through
' StatusCallback from another thread after SetStatusBack.
Imports System.Drawing.Printing
Imports System.Threading

Namespace com.epson.pos.driver

    Public Enum OpenType
        TYPE_PRINTER
    End Enum

    Public Enum ErrorCode
        Success
        Failure
    End Enum

    <Flags()> Public Enum ASB
        ASB_NO_RESPONSE = &H1
        ASB_PRINT_SUCCESS = &H2
        ASB_COVER_OPEN = &H4
        ASB_AUTOCUTTER_ERR = &H8
        ASB_UNRECOVER_ERR = &H10
        ASB_RECEIPT_END = &H20
    End Enum

    Public Delegate Sub StatusCallbackHandler(ByVal dwStatus As ASB)

    Public Class StatusAPI
        Public Event StatusCallback As StatusCallbackHandler

        Private openPrinter As String
        Private statusBack As Boolean

        Public ReadOnly Property IsValid() As Boolean
            Get
                Return openPrinter IsNot Nothing
            End Get
        End Property

        Public Function OpenMonPrinter(ByVal type As OpenType, ByVal printerName As String) As ErrorCode
            For Each installed As String In PrinterSettings.InstalledPrinters
                If installed = printerName Then
                    openPrinter = printerName
                    Return ErrorCode.Success
                End If
            Next
            Return ErrorCode.Failure
        End Function

        Public Function SetStatusBack() As ErrorCode
            If Not IsValid Then Return ErrorCode.Failure
            statusBack = True
            Dim state As String = Environment.GetEnvironmentVariable("STATUSAPI_ASB")
            Dim status As ASB = ASB.ASB_PRINT_SUCCESS
            If Not String.IsNullOrEmpty(state) Then status = CType([Enum].Parse(GetType(ASB), state), ASB)
            Dim reporter As New Thread(Sub()
                                           Thread.Sleep(500)
                                           If statusBack Then RaiseEvent StatusCallback(status)
                                       End Sub)
            reporter.IsBackground = True
            reporter.Start()
            Return ErrorCode.Success
        End Function

        Public Function CancelStatusBack() As ErrorCode
            statusBack = False
            Return Answer()
        End Function

        Public Function CancelError() As ErrorCode
            Return Answer()
        End Function

        Public Function ResetPrinter() As ErrorCode
            Return Answer()
        End Function

        Public Function ForceResetPrinter() As ErrorCode
            Return Answer()
        End Function

        Public Function CloseMonPrinter() As ErrorCode
            statusBack = False
            Dim result As ErrorCode = Answer()
            openPrinter = Nothing
            Return result
        End Function

        ' A command reaches the device only while the monitor is open.
        Private Function Answer() As ErrorCode
            If IsValid Then Return ErrorCode.Success
            Return ErrorCode.Failure
        End Function
    End Class

End Namespace
