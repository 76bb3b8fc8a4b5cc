Option Strict On
Option Explicit On


<Global.System.SerializableAttribute(),  _
 Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0")>  _
Public Class START
    Inherits Object
    
    Private sYSTEMHEADERField As STARTSYSTEMHEADER
    
    Private fILEHEADERField As STARTFILEHEADER
    
    Private fILEDETAILSField() As STARTTODETAILS
    
    Private textField() As String
    
    Public Property SYSTEMHEADER() As STARTSYSTEMHEADER
        Get
            Return Me.sYSTEMHEADERField
        End Get
        Set
            Me.sYSTEMHEADERField = value
        End Set
    End Property
    
    Public Property FILEHEADER() As STARTFILEHEADER
        Get
            Return Me.fILEHEADERField
        End Get
        Set
            Me.fILEHEADERField = value
        End Set
    End Property
    
    <Global.System.Xml.Serialization.XmlArrayItemAttribute("TODETAILS", IsNullable:=false)>  _
    Public Property FILEDETAILS() As STARTTODETAILS()
        Get
            Return Me.fILEDETAILSField
        End Get
        Set
            Me.fILEDETAILSField = value
        End Set
    End Property
    
    <Global.System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Text() As String()
        Get
            Return Me.textField
        End Get
        Set
            Me.textField = value
        End Set
    End Property
End Class

<Global.System.SerializableAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class STARTSYSTEMHEADER
    Inherits Object
    
    Private sTORENUMBERDESTINATIONField As Short
    
    Private sTORENUMBERORGINATEDField As Short
    
    Public Property STORENUMBERDESTINATION() As Short
        Get
            Return Me.sTORENUMBERDESTINATIONField
        End Get
        Set
            Me.sTORENUMBERDESTINATIONField = value
        End Set
    End Property
    
    Public Property STORENUMBERORGINATED() As Short
        Get
            Return Me.sTORENUMBERORGINATEDField
        End Get
        Set
            Me.sTORENUMBERORGINATEDField = value
        End Set
    End Property
End Class

<Global.System.SerializableAttribute(),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class STARTFILEHEADER
    Inherits Object
    
    Private xFR_TYPEField As SByte
    
    Private tRANSFERORDER_ORDER_NUMField As String
    
    Private vENDORCODEField As SByte
    
    Private vENDOR_NAMEField As String
    
    Private aMWS_BUSINESS_DATEField As Integer
    
    Private sHIPHANDLEField As Single
    
    Private tAXField As SByte
    
    Private cOMMENTSField As String
    
    Public Property XFR_TYPE() As SByte
        Get
            Return Me.xFR_TYPEField
        End Get
        Set
            Me.xFR_TYPEField = value
        End Set
    End Property
    
    <Global.System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
    Public Property TRANSFERORDER_ORDER_NUM() As String
        Get
            Return Me.tRANSFERORDER_ORDER_NUMField
        End Get
        Set
            Me.tRANSFERORDER_ORDER_NUMField = value
        End Set
    End Property
    
    Public Property VENDORCODE() As SByte
        Get
            Return Me.vENDORCODEField
        End Get
        Set
            Me.vENDORCODEField = value
        End Set
    End Property
    
    Public Property VENDOR_NAME() As String
        Get
            Return Me.vENDOR_NAMEField
        End Get
        Set
            Me.vENDOR_NAMEField = value
        End Set
    End Property
    
    Public Property AMWS_BUSINESS_DATE() As Integer
        Get
            Return Me.aMWS_BUSINESS_DATEField
        End Get
        Set
            Me.aMWS_BUSINESS_DATEField = value
        End Set
    End Property
    
    Public Property SHIPHANDLE() As Single
        Get
            Return Me.sHIPHANDLEField
        End Get
        Set
            Me.sHIPHANDLEField = value
        End Set
    End Property
    
    Public Property TAX() As SByte
        Get
            Return Me.tAXField
        End Get
        Set
            Me.tAXField = value
        End Set
    End Property
    
    Public Property COMMENTS() As String
        Get
            Return Me.cOMMENTSField
        End Get
        Set
            Me.cOMMENTSField = value
        End Set
    End Property
End Class

<Global.System.SerializableAttribute(),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class STARTTODETAILS
    Inherits Object
    
    Private sTOCKCODEField As Short
    
    Private dESCRIPTIONField As String
    
    Private qUANTITYField As SByte
    
    Private lINEITEMCOSTField As SByte
    
    Private iNVENTORYUNITNAMEField As String
    
    Private oRDERUNITIDField As SByte
    
    Private rEASONField As String
    
    Public Property STOCKCODE() As Short
        Get
            Return Me.sTOCKCODEField
        End Get
        Set
            Me.sTOCKCODEField = value
        End Set
    End Property
    
    Public Property DESCRIPTION() As String
        Get
            Return Me.dESCRIPTIONField
        End Get
        Set
            Me.dESCRIPTIONField = value
        End Set
    End Property
    
    Public Property QUANTITY() As SByte
        Get
            Return Me.qUANTITYField
        End Get
        Set
            Me.qUANTITYField = value
        End Set
    End Property
    
    Public Property LINEITEMCOST() As SByte
        Get
            Return Me.lINEITEMCOSTField
        End Get
        Set
            Me.lINEITEMCOSTField = value
        End Set
    End Property
    
    Public Property INVENTORYUNITNAME() As String
        Get
            Return Me.iNVENTORYUNITNAMEField
        End Get
        Set
            Me.iNVENTORYUNITNAMEField = value
        End Set
    End Property
    
    Public Property ORDERUNITID() As SByte
        Get
            Return Me.oRDERUNITIDField
        End Get
        Set
            Me.oRDERUNITIDField = value
        End Set
    End Property
    
    Public Property REASON() As String
        Get
            Return Me.rEASONField
        End Get
        Set
            Me.rEASONField = value
        End Set
    End Property
End Class
