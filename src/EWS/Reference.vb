' Client-side SOAP proxy for a remote web service. Each call packs its arguments into an object
' array in parameter order, passes it to the SoapHttpClientProtocol base to send to the endpoint
' in Url, and casts element zero of the returned array to the result type. Every operation comes
' in three forms: a blocking call, and a Begin/End pair where End must receive the IAsyncResult
' returned by the matching Begin. The SoapHeaderSecurity instance held in SoapHeaderSecurityValue
' goes out as a header only on the four operations marked for it, so callers set it before those
' calls. UpdateInfo is the shape the update query deserializes into.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace EWS
    
    ''' <summary>
    ''' WebServiceBinding names the SOAP binding these methods belong to, and XmlInclude of Object()
    ''' lets the serializer write object arrays such as objParamVal as parameter values.
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object())),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="FENBEDOR_SapB1_WS_ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class FENBEDOR_SapB1_WS_Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The framework reads this at every call that carries the header, so changing it between
        ''' calls affects only later requests.
        ''' </summary>
        Private soapHeaderSecurityValueField As SoapHeaderSecurity
        
        Public Sub New()
            MyBase.New
            ' Only the starting endpoint; callers may assign Url after construction to reach
            ' another server.
            Me.Url = "http://192.168.10.8/FENBEDOR_SapB1_WS/FENBEDOR_SapB1_WS_Service.asmx"
        End Sub
        
        ''' <summary>
        ''' The framework finds the header by this member name through the string in each
        ''' SoapHeaderAttribute, so renaming the property without changing those strings breaks
        ''' header binding.
        ''' </summary>
        Public Property SoapHeaderSecurityValue() As SoapHeaderSecurity
            Get
                Return Me.soapHeaderSecurityValueField
            End Get
            Set
                Me.soapHeaderSecurityValueField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Document/literal wrapped: the parameters become child elements of one wrapper element
        ''' named after the operation, and the action string tells the server which operation is
        ''' meant.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SoapHeaderSecurityValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Record_Select", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Record_Select(ByVal strSp As String, ByVal strParamList As String, ByVal objParamVal() As Object) As System.Data.DataSet
            ' The name passed to Invoke must equal this method's own name, because the base class
            ' looks up the SOAP metadata for the calling method by that name; the array order must
            ' match the parameter order.
            Dim results() As Object = Me.Invoke("Record_Select", New Object() {strSp, strParamList, objParamVal})
            ' Element zero holds the return value; a response of another type throws
            ' InvalidCastException here.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Returns at once; the callback runs when the response arrives, and asyncState is handed
        ''' back unchanged through the IAsyncResult.
        ''' </summary>
        Public Function BeginRecord_Select(ByVal strSp As String, ByVal strParamList As String, ByVal objParamVal() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Record_Select", New Object() {strSp, strParamList, objParamVal}, callback, asyncState)
        End Function
        
        Public Function EndRecord_Select(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' EndInvoke blocks until the call completes and rethrows any SOAP fault or transport
            ' error raised during the call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("SoapHeaderSecurityValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Record_AddUpdateDelete", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Record_AddUpdateDelete(ByVal strSp As String, ByVal strParamList As String, ByVal objParamVal() As Object) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("Record_AddUpdateDelete", New Object() {strSp, strParamList, objParamVal})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginRecord_AddUpdateDelete(ByVal strSp As String, ByVal strParamList As String, ByVal objParamVal() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Record_AddUpdateDelete", New Object() {strSp, strParamList, objParamVal}, callback, asyncState)
        End Function
        
        Public Function EndRecord_AddUpdateDelete(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("SoapHeaderSecurityValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CompanySelect", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CompanySelect() As String
            ' New Object(-1) {} is an empty array, since an upper bound of -1 gives zero elements;
            ' it is used for operations without parameters.
            Dim results() As Object = Me.Invoke("CompanySelect", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginCompanySelect(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CompanySelect", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndCompanySelect(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("SoapHeaderSecurityValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SAP_Record_Process", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SAP_Record_Process(ByVal strPath As String, ByVal strVerb As String, ByRef resDataSet As System.Data.DataSet, ByVal strHeaderKey As String, ByVal strHeaderValue As String, ByVal strBody As Object) As String
            ' resDataSet is ByRef, so it is both sent and read back.
            Dim results() As Object = Me.Invoke("SAP_Record_Process", New Object() {strPath, strVerb, resDataSet, strHeaderKey, strHeaderValue, strBody})
            ' Ref and out values follow the return value in the results array in declared order.
            ' For example, a reply carrying the string "ok" and a data set arrives as {"ok", ds},
            ' so results(1) replaces the caller's data set.
            resDataSet = CType(results(1),System.Data.DataSet)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' resDataSet is ByVal here because only its outgoing value is needed; the value returned
        ''' by the server reaches the caller through the ByRef parameter of EndSAP_Record_Process.
        ''' </summary>
        Public Function BeginSAP_Record_Process(ByVal strPath As String, ByVal strVerb As String, ByVal resDataSet As System.Data.DataSet, ByVal strHeaderKey As String, ByVal strHeaderValue As String, ByVal strBody As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SAP_Record_Process", New Object() {strPath, strVerb, resDataSet, strHeaderKey, strHeaderValue, strBody}, callback, asyncState)
        End Function
        
        Public Function EndSAP_Record_Process(ByVal asyncResult As System.IAsyncResult, ByRef resDataSet As System.Data.DataSet) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Uses the same index layout as the blocking call: element one is the data set and
            ' element zero the string result.
            resDataSet = CType(results(1),System.Data.DataSet)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' This operation and the three after it have no SoapHeaderAttribute, so no security header
        ''' is sent with them even when SoapHeaderSecurityValue is set.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IniFileOku", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IniFileOku() As String
            Dim results() As Object = Me.Invoke("IniFileOku", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginIniFileOku(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("IniFileOku", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndIniFileOku(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServerDate", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServerDate() As Date
            Dim results() As Object = Me.Invoke("ServerDate", New Object(-1) {})
            ' A date from the server is deserialized to Date and unboxed here.
            Return CType(results(0),Date)
        End Function
        
        Public Function BeginServerDate(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ServerDate", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndServerDate(ByVal asyncResult As System.IAsyncResult) As Date
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Date)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetUpdateInfo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateInfo(ByVal name As String, ByVal platform As String, ByVal arch As String, ByVal maj As Integer, ByVal min As Integer, ByVal bld As Integer) As UpdateInfo
            ' The three integers are boxed into the array and serialized as separate elements in
            ' the order maj, min, bld.
            Dim results() As Object = Me.Invoke("GetUpdateInfo", New Object() {name, platform, arch, maj, min, bld})
            Return CType(results(0),UpdateInfo)
        End Function
        
        Public Function BeginGetUpdateInfo(ByVal name As String, ByVal platform As String, ByVal arch As String, ByVal maj As Integer, ByVal min As Integer, ByVal bld As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetUpdateInfo", New Object() {name, platform, arch, maj, min, bld}, callback, asyncState)
        End Function
        
        Public Function EndGetUpdateInfo(ByVal asyncResult As System.IAsyncResult) As UpdateInfo
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Returns the deserialized UpdateInfo, or Nothing when the response carries no element
            ' for it.
            Return CType(results(0),UpdateInfo)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetUpdateUrl", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateUrl() As String
            Dim results() As Object = Me.Invoke("GetUpdateUrl", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetUpdateUrl(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetUpdateUrl", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGetUpdateUrl(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
    ''' <summary>
    ''' Serialized into the SOAP header of each operation marked with SoapHeaderAttribute.
    ''' IsNullable false means a Nothing instance is not written as a nil element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://tempuri.org/", IsNullable:=false)>  _
    Public Class SoapHeaderSecurity
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' UserName, Password and Company become child elements of the header element, named after
        ''' their properties.
        ''' </summary>
        Private userNameField As String
        
        Private passwordField As String
        
        Private companyField As String
        
        ''' <summary>
        ''' XmlAnyAttribute collects attributes on the header element that match no member and
        ''' writes them back out, so unknown attributes survive a round trip.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute
        
        Public Property UserName() As String
            Get
                Return Me.userNameField
            End Get
            Set
                Me.userNameField = value
            End Set
        End Property
        
        Public Property Password() As String
            Get
                Return Me.passwordField
            End Get
            Set
                Me.passwordField = value
            End Set
        End Property
        
        Public Property Company() As String
            Get
                Return Me.companyField
            End Get
            Set
                Me.companyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Xml.XmlAttribute()
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries no XmlRoot because it only appears nested in the GetUpdateInfo response element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UpdateInfo
        
        Private urlField As String
        
        ''' <summary>
        ''' Stays False when the response has no IsAvailable element, because the serializer leaves
        ''' missing members at their defaults.
        ''' </summary>
        Private isAvailableField As Boolean
        
        Private newVersionField As String
        
        Public Property Url() As String
            Get
                Return Me.urlField
            End Get
            Set
                Me.urlField = value
            End Set
        End Property
        
        Public Property IsAvailable() As Boolean
            Get
                Return Me.isAvailableField
            End Get
            Set
                Me.isAvailableField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The serializer maps this property by its exact name, lowercase first letter included, so
        ''' renaming it changes which XML element fills it.
        ''' </summary>
        Public Property newVersion() As String
            Get
                Return Me.newVersionField
            End Get
            Set
                Me.newVersionField = value
            End Set
        End Property
    End Class
    
End Namespace
