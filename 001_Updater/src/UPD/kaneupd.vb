Imports System.Web.Services.Protocols

Namespace UPD

    ''' <summary>
    ''' SOAP 1.1 client of the update web service. Files to download lie beside its URL, under
    ''' "updates/".
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="kaneupdSoap", [Namespace]:="http://updates.example/"),
     System.ComponentModel.DesignerCategory("code")>
    Public Class kaneupd
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' The client keeps the URL read from clsTools.ServiceURL here, unless Url is set again on
        ''' this instance later.
        ''' </summary>
        Public Sub New()
            Me.Url = clsTools.ServiceURL
        End Sub

        ''' <summary>
        ''' Invoke runs the call synchronously and returns the response values as an object array.
        ''' Element 0 is the method's return value, which is converted implicitly to the declared
        ''' type.
        ''' </summary>
        <SoapDocumentMethod("http://updates.example/IsServiceReady")>
        Public Function IsServiceReady() As Boolean
            Return Me.Invoke("IsServiceReady", New Object() {})(0)
        End Function

        <SoapDocumentMethod("http://updates.example/GetFileHash")>
        Public Function GetFileHash(ByVal AppName As String, ByVal FileName As String, ByVal IsApp As Boolean, ByVal Version As String) As String
            ' Invoke looks up the method of this class named by the string, so the name must stay
            ' in step with the function. The array must also list the arguments in that method's
            ' parameter order.
            Return Me.Invoke("GetFileHash", New Object() {AppName, FileName, IsApp, Version})(0)
        End Function

        <SoapDocumentMethod("http://updates.example/GetFileVersion")>
        Public Function GetFileVersion(ByVal FileName As String) As String
            Return Me.Invoke("GetFileVersion", New Object() {FileName})(0)
        End Function

        ''' <summary>
        ''' The reply is deserialized into a new Updates, whose constructor builds the tblApp and
        ''' tblRes tables that the rows fill. AppType is sent as the enum member's name.
        ''' </summary>
        <SoapDocumentMethod("http://updates.example/CheckForUpdates")>
        Public Function CheckForUpdates(ByVal AppName As String, ByVal AppType As ApplicationTypes, ByVal DownloadResources As Boolean, ByVal Password As String) As Updates
            Return Me.Invoke("CheckForUpdates", New Object() {AppName, AppType, DownloadResources, Password})(0)
        End Function

        ''' <summary>
        ''' Returns a Registration whose tblReg table is built by its own constructor before the
        ''' reply's rows are read in.
        ''' </summary>
        <SoapDocumentMethod("http://updates.example/RegisterApp")>
        Public Function RegisterApp(ByVal RegNum As String, ByVal Password As String) As Registration
            Return Me.Invoke("RegisterApp", New Object() {RegNum, Password})(0)
        End Function

        ''' <summary>
        ''' The count arrives as the first response value and is converted implicitly to Integer.
        ''' </summary>
        <SoapDocumentMethod("http://updates.example/RemainingInstallations")>
        Public Function RemainingInstallations(ByVal RegNum As String, ByVal Password As String) As Integer
            Return Me.Invoke("RemainingInstallations", New Object() {RegNum, Password})(0)
        End Function
    End Class

    ''' <summary>
    ''' The program's latest version (tblApp) and its resource files (tblRes). Travels as schema
    ''' and diffgram, so the rows arrive whole.
    ''' </summary>
    Public Class Updates
        Inherits System.Data.DataSet

        ''' <summary>
        ''' The table and column names and types here must match what the service sends, because the
        ''' incoming rows are matched to these tables by name.
        ''' </summary>
        Public Sub New()
            DataSetName = "Updates"
            With Tables.Add("tblApp").Columns
                .Add("Version", GetType(String))
                .Add("Info", GetType(String))
                .Add("Description", GetType(String))
                .Add("FileSize", GetType(Long))
            End With
            With Tables.Add("tblRes").Columns
                .Add("ResFile", GetType(String))
                .Add("Info", GetType(String))
                .Add("Description", GetType(String))
                .Add("FileSize", GetType(Long))
                ' Last write time as a FILETIME.
                .Add("ModDate", GetType(Long))
            End With
        End Sub
    End Class

    ''' <summary>
    ''' The answer to a registration request: one tblReg row.
    ''' </summary>
    Public Class Registration
        Inherits System.Data.DataSet

        ''' <summary>
        ''' Only the table's shape is built here; the Success and MSG values come from the service's
        ''' reply.
        ''' </summary>
        Public Sub New()
            DataSetName = "Registration"
            With Tables.Add("tblReg").Columns
                .Add("Success", GetType(Boolean))
                .Add("MSG", GetType(String))
            End With
        End Sub
    End Class

    ''' <summary>
    ''' The class has no members, so an instance serializes as an empty element in the service's XML
    ''' namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlType([Namespace]:="http://updates.example/")>
    Public Class ProjectToSend
    End Class

End Namespace
