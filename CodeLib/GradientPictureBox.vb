' Draws a band along the bottom of the control, under a picture, in which a Color2 peak fading to
' Color1 on both sides slides rightward and wraps around. EndInit sizes the control to the picture
' plus the band, hooks the timer and takes one Graphics clipped to the band. StartAnimation hands
' drawing to the timer, and StopAnimation hands it back to a redraw after each paint of the
' picture. All drawing goes through PaintGradient under _PaintLock, because timer ticks come on
' pool threads while paints and ResetPosition come on the UI thread. GradientSizeInProcent reaches
' _GradientSize only in FixSize, so changing it after EndInit leaves the peak width as it was.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Timers

<DefaultProperty("GradientHeight"), ToolboxBitmap(GetType(ProgressBar))> _
Partial Public Class GradientPictureBox
	Implements ISupportInitialize

#Region "Variables"

	''' <summary>
	''' Band area, the strip of the control below the picture; set by FixSize and GradientHeight,
	''' and used as the clip region of _Graphics.
	''' </summary>
	Private _GradientRectF As RectangleF
	''' <summary>
	''' X of the brightest point of the gradient, in pixels from the left of the band; OnTick keeps
	''' it between 0 and the band width.
	''' </summary>
	Private _GradientPosition As Single
	Private _GradientStepNum As Single
	Private _GradientColor2 As Color
	Private _GradientColor1 As Color
	Private _UpdateTimer As New System.Timers.Timer
	''' <summary>
	''' Width in pixels of each of the two fades on either side of the peak, computed from
	''' GradientSizeInProcent in FixSize.
	''' </summary>
	Private _GradientSize As Single
	Private _GradientSizeInProcent As Single
	''' <summary>
	''' Single Graphics from CreateGraphics, shared by the timer thread and the UI thread; every
	''' call that draws with it holds _PaintLock.
	''' </summary>
	Private _Graphics As Graphics
	Private _PaintLock As New Object

#End Region

#Region "Init"

	Public Sub New()

		InitializeComponent()

		_GradientColor1 = Color.White
		_GradientColor2 = Color.Orange

		SetStyle(ControlStyles.AllPaintingInWmPaint, True)
		SetStyle(ControlStyles.UserPaint, True)
		SetStyle(ControlStyles.DoubleBuffer, True)

	End Sub


	Public Overridable Sub BeginInit() Implements ISupportInitialize.BeginInit
	End Sub

	Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
		' FixSize must come first: SetClip and PaintGradient rely on the band rectangle it
		' computes.
		FixSize()
		' Elapsed is raised on a thread-pool thread because no SynchronizingObject is set, so
		' OnTick and PaintGradient run off the UI thread, one at a time under _PaintLock.
		AddHandler _UpdateTimer.Elapsed, AddressOf OnTick
		_Graphics = CreateGraphics()
		_Graphics.SetClip(_GradientRectF)
		' Hooks the paint handler and invalidates the picture, so the still band is drawn after
		' the first paint.
		SetInitialized(True)
	End Sub

#End Region

#Region " Control Properties "

	Public Sub StartAnimation()
		' Unhooks the paint-time redraw before the timer starts, so only OnTick draws while
		' animating.
		SetInitialized(False)
		_UpdateTimer.Start()
	End Sub

	Public Sub StopAnimation()
		_UpdateTimer.Stop()
		SetInitialized(True)
	End Sub

	<Browsable(True), CategoryAttribute("Gradient")> _
	Public Property Color1() As Color
		Get
			Return _GradientColor1
		End Get
		Set(ByVal Value As Color)
			_GradientColor1 = Value
		End Set
	End Property

	<Category("Gradient"), Browsable(True)> _
	Public Property Color2() As Color
		Get
			Return _GradientColor2
		End Get
		Set(ByVal Value As Color)
			_GradientColor2 = Value
		End Set
	End Property

	<Browsable(True), CategoryAttribute("Gradient"), DefaultValue(5I)> _
	Public Property StepNum() As Single
		Get
			Return _GradientStepNum
		End Get
		Set(ByVal Value As Single)
			_GradientStepNum = Value
		End Set
	End Property

	<Browsable(False), CategoryAttribute("Gradient")> _
	Public Property Position() As Single
		Get
			Return _GradientPosition
		End Get
		Set(ByVal Value As Single)
			_GradientPosition = Value
		End Set
	End Property

	<BrowsableAttribute(True), DefaultValueAttribute(20), CategoryAttribute("Gradient")> _
	Public Property Speed() As Double
		Get
			Return _UpdateTimer.Interval
		End Get
		Set(ByVal Value As Double)
			' A running timer is stopped and restarted around the change so it keeps running with
			' the new interval in milliseconds.
			If _UpdateTimer.Enabled = True Then
				_UpdateTimer.Stop()
				_UpdateTimer.Interval = Value
				_UpdateTimer.Start()
			Else
				_UpdateTimer.Interval = Value
			End If
		End Set
	End Property

	Public Sub ResetPosition()
		SyncLock _PaintLock
			' Set position to the middle of the control.
			_GradientPosition = _GradientRectF.Width / 2
			PaintGradient()
		End SyncLock
	End Sub

	<Category("Gradient"), DefaultValue(30I), BrowsableAttribute(True)> _
	Public Property GradientSizeInProcent() As Single
		Get
			Return _GradientSizeInProcent
		End Get
		Set(ByVal Value As Single)
			_GradientSizeInProcent = Value
		End Set
	End Property

	<Browsable(True), CategoryAttribute("Gradient"), DefaultValue(5I)> _
	Public Property GradientHeight() As Single
		Get
			Return _GradientRectF.Height
		End Get
		Set(ByVal Value As Single)
			_GradientRectF.Height = Value
			' Keeps the band's bottom at the control's bottom; the clip of _Graphics set in
			' EndInit is not changed here.
			_GradientRectF.Location = New PointF(0, Me.Height - GradientHeight)
		End Set
	End Property

	<Browsable(True), CategoryAttribute("PictureBox")> _
	Public Property Image() As Image
		Get
			Return PictureBox1.Image
		End Get
		Set(ByVal Value As Image)
			PictureBox1.Image = Value
		End Set
	End Property

#End Region

#Region "Private/Protected Functions"


	Private Sub PictureBox1_PaintAfter(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
		SyncLock _PaintLock
			PaintGradient()
		End SyncLock
	End Sub

	''' <summary>
	''' Fills the band with solid Color1 and a Color2 peak at _GradientPosition that fades back to
	''' Color1 over _GradientSize on each side, repeating any cut-off fade at the opposite edge.
	''' Example with width 200, size 60, position 100: solid 0–40, Color1 to Color2 over 40–100,
	''' Color2 to Color1 over 100–160, solid 160–200.
	''' </summary>
	Protected Overridable Sub PaintGradient()
		Dim br As Drawing2D.LinearGradientBrush
		Dim BrFrame As LinearGradientBrush
		Dim BrFrame2 As LinearGradientBrush
		Dim BrBottomFrame As LinearGradientBrush

		Dim RectBrush1, RectBrush, RectBrushFrame, RectBrushFrame2, RectBrushBottomFrame, RectBrushEnd As RectangleF

		Dim firstPaint As Boolean = False
		Dim secondPaint As Boolean = False

		RectBrush1 = _GradientRectF
		RectBrush = _GradientRectF
		RectBrushEnd = _GradientRectF
		RectBrushFrame = _GradientRectF
		RectBrushBottomFrame = _GradientRectF
		RectBrushFrame2 = _GradientRectF

		' Set the rectangles which the gradient will be drawn in.
		RectBrush1.Width = _GradientSize
		RectBrush1.X = _GradientPosition - RectBrush1.Width
		RectBrush.X = _GradientRectF.X + _GradientPosition
		RectBrush.Width = _GradientSize
		RectBrushFrame.Width = _GradientPosition - _GradientSize
		RectBrushEnd.X = _GradientPosition + _GradientSize
		RectBrushEnd.Width = _GradientRectF.Width - (_GradientPosition + _GradientSize)

		' The gradient runs past the right edge: continue it at the left edge.
		If _GradientPosition + _GradientSize > _GradientRectF.Width Then
			' With position 170 the falling fade also covers −30 to 30, and RectBrushFrame shrinks
			' to 30–110 so the solid part ends where the rising fade starts.
			RectBrushFrame2.X = -(_GradientRectF.Width - _GradientPosition)
			RectBrushFrame2.Width = _GradientSize
			firstPaint = True
			RectBrushFrame.X = RectBrushFrame2.X + _GradientSize
			RectBrushFrame.Width -= (RectBrushFrame2.X + _GradientSize)
		End If

		' The gradient runs past the left edge: continue it at the right edge.
		If _GradientPosition <= _GradientSize Then
			secondPaint = True

			' With position 40 the rising fade also spans 180–240; its part inside the band
			' matches the piece from −20 to 40 shown at the left, and RectBrushEnd fills 100–180.
			RectBrushBottomFrame.X = _GradientRectF.Width - _GradientSize + _GradientPosition
			RectBrushBottomFrame.Width = _GradientSize

			RectBrushEnd.X = RectBrush.X + _GradientSize
			RectBrushEnd.Width = RectBrushBottomFrame.X - RectBrushEnd.X
		End If

		' Angle 0 gives a left-to-right gradient over each rectangle; the brushes for both wrap
		' cases are made even when their rectangles are not filled.
		br = New LinearGradientBrush(RectBrush1, _GradientColor1, _GradientColor2, 0, True)
		BrFrame = New LinearGradientBrush(RectBrush, _GradientColor2, _GradientColor1, 0, True)
		BrFrame2 = New LinearGradientBrush(RectBrushBottomFrame, Me._GradientColor1, _GradientColor2, 0, True)
		BrBottomFrame = New LinearGradientBrush(RectBrushFrame2, Me._GradientColor2, _GradientColor1, 0, True)
		Dim fillBr As New SolidBrush(_GradientColor1)

		' Exceptions from the fills are caught and dropped, so the brushes below are disposed
		' either way.
		Try
			With _Graphics
				'draw first
				.FillRectangle(fillBr, RectBrushFrame)
				.FillRectangle(br, RectBrush1)
				.FillRectangle(BrFrame, RectBrush)
				.FillRectangle(fillBr, RectBrushEnd)

				If firstPaint Then
					.FillRectangle(BrBottomFrame, RectBrushFrame2)
				End If
				If secondPaint Then
					.FillRectangle(BrFrame2, RectBrushBottomFrame)
				End If


			End With
		Catch ex As Exception
		End Try

		br.Dispose()
		BrFrame.Dispose()
		BrFrame2.Dispose()
		BrBottomFrame.Dispose()
		fillBr.Dispose()
	End Sub


	Protected Overridable Sub OnTick(ByVal sender As Object, _
						  ByVal e As ElapsedEventArgs)
		' Increments the gradient position by the _GradientStepNum property value. 
		'       Also, if it is position is greater than the area it is painted on, then 
		'       set the position to zero, creating the illusion of an infinite gradient.
		SyncLock _PaintLock
			' Example with StepNum 5 and width 200: 195 goes to 200 and is kept, the next tick
			' gives 205, which resets to 0.
			_GradientPosition += _GradientStepNum
			If _GradientPosition > _GradientRectF.Width Then _GradientPosition = 0

			PaintGradient()
		End SyncLock
	End Sub

#End Region

#Region " Private Private"

	Private _Initialized As Boolean

	''' <summary>
	''' True while the strip stands still (after EndInit and StopAnimation): it is then drawn again
	''' after each paint of the picture. While the timer runs (False), OnTick draws it.
	''' </summary>
	Private Sub SetInitialized(ByVal initialized As Boolean)
		' Returning on an unchanged value keeps the Paint handler from being added twice, which
		' would draw the band twice per paint.
		If initialized = _Initialized Then Return
		_Initialized = initialized
		If initialized Then
			AddHandler PictureBox1.Paint, AddressOf PictureBox1_PaintAfter
			PictureBox1.Invalidate()
		Else
			RemoveHandler PictureBox1.Paint, AddressOf PictureBox1_PaintAfter
		End If
	End Sub

	Private Sub FixSize()

		If PictureBox1.Image Is Nothing Then
			' Without an image the picture area collapses, leaving the control only as tall as the
			' band.
			PictureBox1.Height = 0
		End If

		Me.Width = PictureBox1.Width
		' Example: a 300×100 picture and GradientHeight 5 give a 300×105 control with the band at
		' y 100.
		Me.Height = CInt(GradientHeight) + PictureBox1.Height

		_GradientRectF.Width = Me.Width
		_GradientRectF.Location = New PointF(0, Me.Height - GradientHeight)

		' Set position to the middle of the control.
		_GradientPosition = _GradientRectF.Width / 2

		' Example: width 300 and GradientSizeInProcent 30 give 90 pixels; Decimal Math.Round
		' rounds halves to even, so 12.5 becomes 12.
		_GradientSize = Math.Round(CDec(GradientSizeInProcent) * (CDec(_GradientRectF.Width) / 100))
	End Sub


#End Region

End Class
