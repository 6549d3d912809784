' Describes pie chart slices and supplies their colours. PieSlice holds a slice's label, value and
' colour, plus start, sweep, offset, centre, expanded and hover fields that are stored here but
' computed elsewhere. ColorPalette gives out colours by index from a table of fourteen, wrapping
' past the end and brightening on each further lap. ChartDefaults keeps two shared integers that
' any code can change.
Imports System.Drawing

Public Class PieSlice
	''' <summary>
	''' Assigning through the properties rather than the fields makes the Color setter derive
	''' HighlightColor during construction.
	''' </summary>
	Public Sub New(ByVal Label As String, ByVal Value As Integer, ByVal Color As Color)
		Me.Label = Label
		Me.Value = Value
		Me.Color = Color
	End Sub


	Public Property Color() As System.Drawing.Color
		Get
			Return m_Color
		End Get
		Set(ByVal Value As System.Drawing.Color)
			m_Color = Value
			' Each channel is scaled by 1.5 and capped at 255, and alpha is forced to opaque. For
			' example, R 101 gives 151.5, which CInt rounds to 152, and R 200 gives 300, which is
			' capped to 255. Setting Color later overwrites any HighlightColor assigned directly.
			Me.HighlightColor = Color.FromArgb(255, Math.Min(255, CInt(m_Color.R * 1.5F)), Math.Min(255, CInt(m_Color.G * 1.5F)), Math.Min(255, CInt(m_Color.B * 1.5F)))
		End Set
	End Property

	Public Property Label() As String
		Get
			Return m_Label
		End Get
		Set(ByVal Value As String)
			m_Label = Value
		End Set
	End Property

	Public Property HighlightColor() As System.Drawing.Color
		Get
			Return m_HighlightColor
		End Get
		Set(ByVal Value As System.Drawing.Color)
			m_HighlightColor = Value
		End Set
	End Property

	Public Property StartPos() As Single
		Get
			Return m_StartPos
		End Get
		Set(ByVal Value As Single)
			m_StartPos = Value
		End Set
	End Property

	Public Property SweepSize() As Single
		Get
			Return m_SweepSize
		End Get
		Set(ByVal Value As Single)
			m_SweepSize = Value
		End Set
	End Property

	Public Property Value() As Integer
		Get
			Return m_Value
		End Get
		Set(ByVal Value As Integer)
			m_Value = Value
		End Set
	End Property

	Public Property ExpandOffset() As System.Drawing.Point
		Get
			Return m_ExpandOffset
		End Get
		Set(ByVal Value As System.Drawing.Point)
			m_ExpandOffset = Value
		End Set
	End Property

	Public Property CenterPoint() As System.Drawing.Point
		Get
			Return m_CenterPoint
		End Get
		Set(ByVal Value As System.Drawing.Point)
			m_CenterPoint = Value
		End Set
	End Property

	Public Property IsExpanded() As Boolean
		Get
			Return m_IsExpanded
		End Get
		Set(ByVal Value As Boolean)
			m_IsExpanded = Value
		End Set
	End Property

	''' <summary>
	''' Friend, so only code in this assembly can read or set the hover flag.
	''' </summary>
	Friend Property IsOver() As Boolean
		Get
			Return m_IsOver
		End Get
		Set(ByVal Value As Boolean)
			m_IsOver = Value
		End Set
	End Property

	Dim m_Label As String
	Dim m_Value As Integer
	Dim m_Color As System.Drawing.Color
	Dim m_HighlightColor As System.Drawing.Color
	Dim m_StartPos As Single
	Dim m_SweepSize As Single
	Dim m_ExpandOffset As Point
	Dim m_CenterPoint As Point
	Dim m_IsExpanded As Boolean = False
	Dim m_IsOver As Boolean = False

End Class

Friend Class ChartDefaults
	''' <summary>
	''' These are shared fields, so a change is seen by every reader in the process.
	''' </summary>
	Public Shared Spacing As Integer = 10
	Public Shared Thickness As Integer = 3
End Class

Friend Class ColorPalette
	Dim m_Colors() As Color = New Color(13) {}

	Public Sub New()
		m_Colors(0) = Color.Tomato
		m_Colors(1) = Color.LimeGreen
		m_Colors(2) = Color.Orange
		m_Colors(3) = Color.DarkSeaGreen
		m_Colors(4) = Color.SteelBlue
		m_Colors(5) = Color.MediumOrchid
		m_Colors(6) = Color.Goldenrod
		m_Colors(7) = Color.LightBlue
		m_Colors(8) = Color.LightGreen
		m_Colors(9) = Color.Coral
		m_Colors(10) = Color.Aquamarine
		m_Colors(11) = Color.DeepSkyBlue
		m_Colors(12) = Color.LightSalmon
		m_Colors(13) = Color.SkyBlue
	End Sub

	Public Sub SetColor(ByVal Index As Integer, ByVal NewColor As Color)
		' An out-of-range index is ignored without raising an error.
		If Index < 0 OrElse Index >= m_Colors.Length Then
			Return
		End If
		m_Colors(Index) = NewColor
	End Sub

	Public Function GetColor(ByVal Index As Integer) As Color
		' Mod wraps an index past 13 back onto the table.
		Dim c As Color = m_Colors(Index Mod m_Colors.Length)
		' "\" divides as integers and truncates; e.g. Index 20 uses colour 6 with step
		' 1.
		Dim BrightnessStep As Integer = Index \ m_Colors.Length
		If BrightnessStep > 0 Then
			' The step is added to each channel, capped at 255, and the result is opaque. For
			' example, step 1 on SteelBlue (70,130,180) gives (71,131,181).
			c = Color.FromArgb(CInt(Math.Min((c.R + BrightnessStep), 255)), CInt(Math.Min((c.G + BrightnessStep), 255)), CInt(Math.Min((c.B + BrightnessStep), 255)))
		End If
		Return c
	End Function
End Class
