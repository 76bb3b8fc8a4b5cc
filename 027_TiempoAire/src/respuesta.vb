Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.18020"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Partial Public Class respuesta

    ''' <summary>
    ''' XmlSerializer maps each public property below to an XML attribute on a root element named
    ''' respuesta with no namespace. These private fields only back those properties.
    ''' </summary>
    Private errorcodeField As Integer

    Private resultField As String

    Private authcodeField As String

    Private responsemessageField As String

    Private carrierField As String

    Private skuField As String

    ''' <summary>
    ''' The monto attribute must parse as an XML decimal, and errorcode as an integer. A malformed
    ''' value makes XmlSerializer.Deserialize throw InvalidOperationException, while a missing
    ''' attribute leaves the field at zero.
    ''' </summary>
    Private montoField As Decimal

    Private numeroField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property errorcode() As Integer
        Get
            ' errorcode and monto are value types, so their getters return 0 when the attribute
            ' was absent. The string properties return Nothing instead.
            Return Me.errorcodeField
        End Get
        Set
            ' The setters store the value without checking it. Deserialization assigns attributes
            ' through these setters, so any text the XML holds reaches the string fields as is.
            Me.errorcodeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property result() As String
        Get
            Return Me.resultField
        End Get
        Set
            Me.resultField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property authcode() As String
        Get
            Return Me.authcodeField
        End Get
        Set
            Me.authcodeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property responsemessage() As String
        Get
            Return Me.responsemessageField
        End Get
        Set
            Me.responsemessageField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property carrier() As String
        Get
            Return Me.carrierField
        End Get
        Set
            Me.carrierField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property sku() As String
        Get
            Return Me.skuField
        End Get
        Set
            Me.skuField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property monto() As Decimal
        Get
            ' monto is Decimal rather than a floating type, so an amount like 10.50 read from the
            ' attribute keeps its exact decimal digits.
            Return Me.montoField
        End Get
        Set
            Me.montoField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property numero() As String
        Get
            Return Me.numeroField
        End Get
        Set
            Me.numeroField = value
        End Set
    End Property
End Class
