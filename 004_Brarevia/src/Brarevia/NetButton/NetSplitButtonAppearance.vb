' Holds the border and pressed/hover background settings for one NetSplitButton and pushes each
' change back to that button. A setter does nothing when the value is unchanged. Otherwise it
' stores the value, asks the owner to recompute its part state, invalidates it and calls Update so
' it repaints at once. BorderSize also has the owner resize to its contents first. Equality
' compares the owner by reference plus the four settings.
Imports System.ComponentModel
Imports System.Drawing

Namespace Brarevia.NetButton
<TypeConverterAttribute(GetType(Global.Dialogs.NetSplitButtonAppearanceConverter))>
Public NotInheritable Class NetSplitButtonAppearance
    Implements IEquatable(Of NetSplitButtonAppearance)


#Region "Constants"
    ''' <summary>
    ''' Keep this in step with the DefaultValue(1) attribute on BorderSize so the designer's default
    ''' check matches the real starting value.
    ''' </summary>
    Private Const defaultBorderSize As Integer = 1
#End Region

#Region "IEquatable, Equal, GetHashCode"
    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        ' TryCast yields Nothing for any other type, so the typed overload returns False.
        Return Equals(TryCast(obj, NetSplitButtonAppearance))
    End Function

    Public Overloads Overrides Function GetHashCode() As Integer
        ' Combines the same five inputs that Equals compares, so equal instances hash alike; the
        ' hash changes whenever a setting changes.
        Return button.GetHashCode() Xor
            _borderColor.GetHashCode() Xor
            _borderSize.GetHashCode() Xor
            _mouseDownBackColor.GetHashCode() Xor
            _mouseOverBackColor.GetHashCode()
    End Function

    ''' <summary>
    ''' The owner is compared by reference, so appearances of two different buttons are never equal,
    ''' even with identical settings.
    ''' </summary>
    Private Overloads Function Equals(other As NetSplitButtonAppearance) As Boolean Implements IEquatable(Of NetSplitButtonAppearance).Equals
        Return (Not other Is Nothing) _
            AndAlso Object.ReferenceEquals(button, other.button) _
            AndAlso (_borderColor = other._borderColor) _
            AndAlso (_borderSize = other._borderSize) _
            AndAlso (_mouseDownBackColor = other._mouseDownBackColor) _
            AndAlso (_mouseOverBackColor = other._mouseOverBackColor)
    End Function
#End Region

#Region "Fields"
    ''' <summary>
    ''' Color.Empty means no color chosen and matches the empty-string DefaultValue on the color
    ''' properties.
    ''' </summary>
    Private _borderColor As Color = Color.Empty
    Private _borderSize As Integer = defaultBorderSize
    Private _mouseDownBackColor As Color = Color.Empty
    Private _mouseOverBackColor As Color = Color.Empty
    ''' <summary>
    ''' Set once by the constructor; every setter calls back into this owner.
    ''' </summary>
    Private ReadOnly button As NetSplitButton
#End Region

    Friend Sub New(owner As NetSplitButton)
        ' A null owner is rejected here because every setter dereferences it.
        If owner Is Nothing Then Throw New ArgumentNullException("owner") ' NOXLAT
        button = owner
    End Sub

#Region "Property BorderColor"
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
     Category("Appearance"),
     Browsable(True),
     Description("Specifies the color of border around button"),
     DefaultValue(GetType(Color), "")>
    Public Property BorderColor() As Color
        Get
            Return _borderColor
        End Get
        Set(value As Color)
            ' Skipping equal values avoids a needless state update and synchronous repaint.
            If _borderColor = value Then Return
            _borderColor = value
            ' Part state is refreshed before invalidating so the forced paint from Update draws
            ' with the new color.
            button.UpdatePartState()
            button.Invalidate()
            button.Update()
        End Set
    End Property
#End Region

#Region "Property BorderSize"
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
     Category("Appearance"),
     Browsable(True),
     Description("Specifies the size of border around button in pixels"),
     DefaultValue(1)>
    Public Property BorderSize() As Integer
        Get
            Return _borderSize
        End Get
        Set(value As Integer)
            If _borderSize = value Then Return
            _borderSize = value
            ' The border width affects the size the contents need, so resizing comes before the
            ' state update and repaint.
            button.ResizeToContents()
            button.UpdatePartState()
            button.Invalidate()
            button.Update()
        End Set
    End Property
#End Region

#Region "Property MouseDownBackColor"
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
     Category("Appearance"),
     Browsable(True),
     Description("Specifies the color of the client area while the button is pressed"),
     DefaultValue(GetType(Color), "")>
    Public Property MouseDownBackColor() As Color
        Get
            Return _mouseDownBackColor
        End Get
        Set(value As Color)
            ' Same no-change guard as BorderColor.
            If _mouseDownBackColor = value Then Return
            _mouseDownBackColor = value
            button.UpdatePartState()
            button.Invalidate()
            button.Update()
        End Set
    End Property
#End Region

#Region "Property MouseOverBackColor"
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
     Category("Appearance"),
     Browsable(True),
     Description("Specifies the color of the client area while cursor IS in it"),
     DefaultValue(GetType(Color), "")>
    Public Property MouseOverBackColor() As Color
        Get
            Return _mouseOverBackColor
        End Get
        Set(value As Color)
            ' Same no-change guard and repaint sequence as MouseDownBackColor.
            If _mouseOverBackColor = value Then Return
            _mouseOverBackColor = value
            button.UpdatePartState()
            button.Invalidate()
            button.Update()
        End Set
    End Property
#End Region

End Class
End Namespace
