Imports System.Runtime.InteropServices


''' <summary>
''' Class used to transfer the start test data object to com clients (managed -> legacy unmanaged)
''' </summary>
<ComClass(ComStartRfTestData.ClassId, ComStartRfTestData.InterfaceId, ComStartRfTestData.EventsId)>
Public Class ComStartRfTestData

    ''' <summary>
    ''' The clsid of this class = guid of this class
    ''' </summary>
    Public Const ClassId As String = "ea4d9596-a4ae-432a-b0f3-a23cf441fef9"

    ''' <summary>
    ''' The _clssid = guid of the default interface created from newclass.vb
    ''' </summary>
    Public Const InterfaceId As String = "df58db04-bc35-4000-8828-42ff4c8d3564"

    ''' <summary>
    ''' The default events id of the class. Does not realy have any events but suppress a
    ''' interop type dll warning.
    ''' </summary>
    Public Const EventsId As String = "fc56529b-4177-45d7-8c89-699d9730ae8a"

    Public Const NoValue As Integer = -1

    ''' <summary>
    ''' A COM-created instance keeps False and zero in every field. SetParameters changes only the
    ''' channel and the test code.
    ''' </summary>
    Private _hasError As Boolean
    Private _powerstate As Byte
    Private _channel As Byte
    Private _testCode As Byte

    ''' <summary>
    ''' Initializues an instance for com use.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes an instance for .Net use.
    ''' </summary>
    Public Sub New(hasError As Boolean, powerstate As Byte?, channel As Byte?, testCode As Byte?)
        _hasError = hasError
        _powerstate = CByte(If(powerstate Is Nothing, NoValue And &HFF, powerstate.Value))
        _channel = CByte(If(channel Is Nothing, NoValue And &HFF, channel.Value))
        _testCode = CByte(If(testCode Is Nothing, NoValue And &HFF, testCode.Value))
    End Sub

    ''' <summary>
    ''' Read-only. Only the .Net constructor sets it.
    ''' </summary>
    Public ReadOnly Property HasError As Boolean
        Get
            Return _hasError
        End Get
    End Property

    Public ReadOnly Property Powerstate As Byte
        Get
            Return _powerstate
        End Get
    End Property

    Public ReadOnly Property Channel As Byte
        Get
            Return _channel
        End Get
    End Property

    Public ReadOnly Property TestCode As Byte
        Get
            Return _testCode
        End Get
    End Property

    ''' <summary>
    ''' HasError and Powerstate keep the values from construction, because only channel and test
    ''' code are written here.
    ''' </summary>
    Public Sub SetParameters(channel As Byte, testCode As Byte)
        _channel = CByte(If(channel <= 0, NoValue And &HFF, channel))
        _testCode = CByte(If(testCode <= 0, NoValue And &HFF, testCode))
    End Sub

End Class
