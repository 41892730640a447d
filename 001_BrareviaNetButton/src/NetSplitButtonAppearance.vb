' Holds the border and mouse-state colors for one NetSplitButton. Each setter returns early on an
' unchanged value; otherwise it stores the value and has the owner recompute its visual state,
' invalidate and repaint at once. Changing BorderSize also re-runs text autosizing first. Equality
' compares owner identity plus all four values.
Imports System.ComponentModel

#Region "CNetSplitButtonAppearance Class"

<TypeConverter(GetType(NetSplitButtonAppearanceConverter))> _
Public NotInheritable Class NetSplitButtonAppearance
    Implements IEquatable(Of NetSplitButtonAppearance)

#Region "Declarations"
    Private Const DefaultBorderSize As Integer = 1
    Private ReadOnly _Owner As NetSplitButton 'NOTE: This variable should be Inialiazed ONLY ONE TIME
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Friend, so only code in this assembly can create an instance. A null owner is rejected
    ''' because every setter and GetHashCode dereference it.
    ''' </summary>
    Friend Sub New(ByVal Owner As NetSplitButton)
        If (Owner Is Nothing) Then
            Throw New ArgumentNullException("owner")
        End If

        ' The ReadOnly field binds this instance to one button for its whole life.
        Me._Owner = Owner
    End Sub
#End Region

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' TryCast yields Nothing for a non-matching type, which the typed overload turns into
        ' False.
        Return Me.Equals(TryCast(obj, NetSplitButtonAppearance))
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Mixes the same five members that Equals compares, so instances that compare equal also
        ' produce equal hashes.
        Return Me._Owner.GetHashCode() Xor Me._BorderColor.GetHashCode() Xor Me._BorderSize.GetHashCode() Xor Me._MouseDownBackColor.GetHashCode() Xor Me._MouseOverBackColor.GetHashCode()
    End Function

    ''' <summary>
    ''' Private, so it is reached only through IEquatable or the Object override. The owner is
    ''' compared by reference, so appearances of two different buttons are never equal, even with
    ''' identical values.
    ''' </summary>
    Private Overloads Function Equals(ByVal other As NetSplitButtonAppearance) As Boolean Implements System.IEquatable(Of NetSplitButtonAppearance).Equals
        If other Is Nothing Then
            Return False
        End If

        If Not Object.ReferenceEquals(Me._Owner, other._Owner) _
             OrElse Not Me._BorderColor = other._BorderColor _
             OrElse Not Me._BorderSize = other._BorderSize _
             OrElse Not Me._MouseDownBackColor = other._MouseDownBackColor _
             OrElse Not Me._MouseOverBackColor = other._MouseOverBackColor Then

            Return False
        End If

        Return True
    End Function

#Region "Properties"

#Region "BorderColor"
    Private _BorderColor As Color = Color.Empty
    ''' <summary>
    ''' Specifies the color of border around button
    ''' </summary>
    <Category("Appearance")> _
    <DefaultValue(GetType(Color), "")> _
    <Browsable(True)> _
    <DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <Description("Specifies the color of border around button")> _
    Public Property BorderColor() As Color
        Get
            Return Me._BorderColor
        End Get
        Set(ByVal value As Color)
            ' Skipping unchanged values avoids a needless synchronous repaint, for example when
            ' the designer reassigns the same color.
            If Me._BorderColor = value Then Return
            Me._BorderColor = value
            ' The state is recomputed before Invalidate so that the repaint uses the new color.
            ' Update then paints immediately rather than waiting for the next message loop pass.
            Me._Owner.SetVisualState()
            Me._Owner.Invalidate()
            Me._Owner.Update()
        End Set
    End Property
#End Region

#Region "BorderSize"
    ''' <summary>
    ''' Starts at the same value as the DefaultValue attribute, so the designer does not serialize
    ''' an untouched border size.
    ''' </summary>
    Private _BorderSize As Integer = DefaultBorderSize
    ''' <summary>
    ''' Specifies the size of border around button in pixels
    ''' </summary>
    <Category("Appearance")> _
    <DefaultValue(DefaultBorderSize)> _
    <Browsable(True)> _
    <DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <Description("Specifies the size of border around button in pixels")> _
    Public Property BorderSize() As Integer
        Get
            Return Me._BorderSize
        End Get
        Set(ByVal value As Integer)
            ' The value is stored without any range check, so zero or negative sizes are passed on
            ' to the owner as given.
            If Me._BorderSize = value Then Return
            Me._BorderSize = value
            ' Text autosizing runs before the state refresh and repaint, so the new border width
            ' is reflected in the layout that gets drawn.
            Me._Owner.AutoSizeButtonText()
            Me._Owner.SetVisualState()
            Me._Owner.Invalidate()
            Me._Owner.Update()
        End Set
    End Property
#End Region

#Region "MouseDownBackColor"
    Private _MouseDownBackColor As Color = Color.Empty
    ''' <summary>
    ''' Specifies the color of the client area while the button is pressed
    ''' </summary>
    <Category("Appearance")> _
    <DefaultValue(GetType(Color), "")> _
    <Browsable(True)> _
    <DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <Description("Specifies the color of the client area while the button is pressed")> _
    Public Property MouseDownBackColor() As Color
        Get
            Return Me._MouseDownBackColor
        End Get

        Set(ByVal value As Color)
            If Me._MouseDownBackColor = value Then Return
            Me._MouseDownBackColor = value
            ' Follows the same refresh order as BorderColor.
            Me._Owner.SetVisualState()
            Me._Owner.Invalidate()
            Me._Owner.Update()
        End Set
    End Property
#End Region

#Region "MouseOverBackColor"
    Private _MouseOverBackColor As Color = Color.Empty
    ''' <summary>
    ''' Specifies the color of the client area while cursor IS in it
    ''' </summary>
    <Category("Appearance")> _
    <DefaultValue(GetType(Color), "")> _
    <Browsable(True)> _
    <DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <Description("Specifies the color of the client area while cursor IS in it")> _
    Public Property MouseOverBackColor() As Color
        Get
            Return Me._MouseOverBackColor
        End Get
        Set(ByVal value As Color)
            If Me._MouseOverBackColor = value Then Return
            Me._MouseOverBackColor = value
            ' Follows the same refresh order as the other color setters.
            Me._Owner.SetVisualState()
            Me._Owner.Invalidate()
            Me._Owner.Update()
        End Set
    End Property
#End Region

#End Region

End Class
#End Region
