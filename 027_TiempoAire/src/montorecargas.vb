' XML-serializable classes for a recharge amount list. The root element montorecargas carries a
' carrier attribute and repeated montos child elements, each with sku and monto attributes.
' XmlSerializer maps each montos element to one montorecargasMontos entry in document order.
Imports System.Web.Services
Imports System.Xml
Imports System.Xml.Serialization

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.18020"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class montorecargas

    ''' <summary>
    ''' Holds one entry per montos child element, filled and written by the XmlElement mapping
    ''' below.
    ''' </summary>
    Private montosField() As montorecargasMontos

    Private carrierField As String

    <System.Xml.Serialization.XmlElementAttribute("montos")> _
    Public Property montos() As montorecargasMontos()
        Get
            Return Me.montosField
        End Get
        Set(value As montorecargasMontos())
            Me.montosField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property carrier() As String
        Get
            Return Me.carrierField
        End Get
        Set(value As String)
            Me.carrierField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.18020"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class montorecargasMontos

    Private skuField As String

    ''' <summary>
    ''' Read and written as an xs:decimal attribute, so the XML uses a dot separator whatever the
    ''' machine's culture.
    ''' </summary>
    Private montoField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property sku() As String
        Get
            Return Me.skuField
        End Get
        Set(value As String)
            Me.skuField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property monto() As Decimal
        Get
            Return Me.montoField
        End Get
        Set(value As Decimal)
            Me.montoField = value
        End Set
    End Property
End Class
