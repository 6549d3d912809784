''' <summary>
''' usefull picture control
''' </summary>
Partial Public Class PictureBoxEx

	'---------------------------------------------------------------
	' Methods
	'---------------------------------------------------------------
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		Me.bEditModify = False
		' New controls fit their image to the parent keeping its aspect ratio until another mode
		' is applied.
		Me.mSizeMode = SizeModeEx.KeepRatio
	End Sub


	'---------------------------------------------------------------
	' Events
	'---------------------------------------------------------------
	Public Delegate Sub DoubleClickHandler(ByVal Sender As Object, ByVal E As EventArgs)

	Public Event DoubleClicked As DoubleClickHandler

	'---------------------------------------------------------------
	' Enums
	'---------------------------------------------------------------
	Public Enum SizeModeEx
		Normal
		Stretch
		KeepRatio
		''' <summary>
		''' Zoom has the same value as KeepRatio, so SetImageUpEx treats both alike.
		''' </summary>
		Zoom = KeepRatio
	End Enum

	'---------------------------------------------------------------
	' Properties
	'---------------------------------------------------------------
	''' <summary>
	''' Neccessary evil to access the picturebox
	''' </summary>
	Public Property Image() As Image
		Get
			Return Me.PictureBox1.Image
		End Get
		Set(ByVal Value As Image)
			Me.PictureBox1.Image = Value
		End Set
	End Property

	''' <summary>
	''' Setting SizeMode only records the choice; ApplySizeMode lays the image out with it.
	''' </summary>
	Dim mSizeMode As SizeModeEx
	Public Property SizeMode() As SizeModeEx
		Get
			Return Me.mSizeMode
		End Get
		Set(ByVal Value As SizeModeEx)
			Me.mSizeMode = Value
		End Set
	End Property

	Dim bEditMode As Boolean
	Public WriteOnly Property EditMode() As Boolean
		Set(ByVal Value As Boolean)
			Me.bEditMode = Value
		End Set
	End Property

	Dim bEditModify As Boolean
	Public ReadOnly Property EditModify() As Boolean
		Get
			Return Me.bEditModify
		End Get
	End Property

	''' <summary>
	''' Puts bmpEx in the picture box when marks were made, then disposes gEx; EditModify is not
	''' cleared here.
	''' </summary>
	Public Sub ApplyEdits()
		If Me.bEditModify Then
			Me.PictureBox1.Image = Me.bmpEx
		End If
		If Not (Me.gEx Is Nothing) Then
			Me.gEx.Dispose()
		End If
	End Sub

	Public Sub ApplySizeMode()
		Me.SetImageUpEx(Me.mSizeMode)
	End Sub

	Public Sub ApplySizeMode(ByVal SizeMode As SizeModeEx)

		Me.SetImageUpEx(SizeMode)

	End Sub
	''' <summary>
	''' Lays out the control in its parent and the picture box in the control for the given mode,
	''' and stores that mode in mSizeMode. Without a parent or an image only AutoScroll is turned
	''' off.
	''' </summary>
	Private Sub SetImageUpEx(ByVal SizeMode As SizeModeEx)

		Me.AutoScroll = False
		If Not (Me.Parent Is Nothing) Then
			If Me.PictureBox1.Image Is Nothing Then Exit Sub

			Try
				' Hidden while size and docking change, shown again at the end of the Try.
				Me.Visible = False

				Dim bmpWidth As Integer
				bmpWidth = Me.PictureBox1.Image.Width

				Dim bmpHeight As Integer
				bmpHeight = Me.PictureBox1.Image.Height

				Dim bmpRatio As Double
				' The operands are Integer but / gives a Double, so 400 by 300 yields 1.333.
				bmpRatio = bmpWidth / bmpHeight

				Dim cW As Integer
				Dim cH As Integer

				Dim pLeft As Integer
				Dim pTop As Integer

				'set to fit the parent
				cW = Me.Parent.Width
				cH = Me.Parent.Height

				Select Case SizeMode
					Case SizeModeEx.Stretch
						'pb = Stretch<->Parent
						Me.Dock = DockStyle.Fill
						Me.PictureBox1.Dock = DockStyle.Fill
						Me.Width = cW
						Me.Height = cH

						Me.PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
						Me.mSizeMode = SizeModeEx.Stretch

					Case SizeModeEx.KeepRatio
						Me.Dock = DockStyle.None
						Me.PictureBox1.Dock = DockStyle.None

						' Example: a 400×300 image in a 600×400 parent is wider than tall, so
						' width 600 and height 450; 450 exceeds 400, so height 400 and width 533,
						' the Doubles being rounded when stored in the Integer sizes.
						If bmpWidth < bmpHeight Then
							'resize by height
							Me.Height = cH
							Me.Width = Me.Height * bmpRatio
							If Me.Width > cW Then
								Me.Width = cW
								Me.Height = Me.Width / bmpRatio
							End If
						Else
							'resize by width
							Me.Width = cW
							Me.Height = Me.Width / bmpRatio
							'if height is bigger than parent then
							'resize by height
							If Me.Height > cH Then
								Me.Height = cH
								Me.Width = Me.Height * bmpRatio
							End If
						End If

						'pb = Keep Ratio <->Bitmap
						Me.PictureBox1.Width = Me.Width
						Me.PictureBox1.Height = Me.Height
						Me.PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
						Me.mSizeMode = SizeModeEx.KeepRatio

						' Docked only after the sizes are set, so the control fills the parent
						' while the picture box keeps the fitted size and is centred; in the
						' example pLeft is 34 (67/2 = 33.5, rounded to even) and pTop 0.
						Me.Dock = DockStyle.Fill
						pLeft = (cW - Me.PictureBox1.Width) / 2
						pTop = (cH - Me.PictureBox1.Height) / 2

						' The offsets are skipped only when both are negative; a single negative
						' one is left unapplied.
						If Not (pLeft < 0 AndAlso pTop < 0) Then
							Me.BackColor = Me.Parent.BackColor
							If pLeft >= 0 Then
								Me.PictureBox1.Left = pLeft
							End If
							If pTop >= 0 Then
								Me.PictureBox1.Top = pTop
							End If
						End If

					Case SizeModeEx.Normal
						Me.Dock = DockStyle.Fill

						'pb = Normal <-> Bitmap
						Me.PictureBox1.Dock = DockStyle.None
						' The picture box takes the image's own size and the control scrolls when
						' that is larger than the parent; offsets below 0 are clamped so the image
						' starts at the top-left corner.
						Me.PictureBox1.Width = bmpWidth
						Me.PictureBox1.Height = bmpHeight
						Me.PictureBox1.SizeMode = PictureBoxSizeMode.CenterImage

						Me.AutoScroll = True
						Me.mSizeMode = SizeModeEx.Normal
						Me.BackColor = Me.Parent.BackColor

						pLeft = (cW - bmpWidth) / 2
						pTop = (cH - bmpHeight) / 2

						If pLeft < 0 Then
							Me.PictureBox1.Left = 0
						Else
							Me.PictureBox1.Left = pLeft
						End If
						If pTop >= 0 Then
							Me.PictureBox1.Top = pTop
						Else
							Me.PictureBox1.Top = 0
						End If
					Case Else
				End Select

				' Centres the control itself in its parent by its current size, clamping to 0 so a
				' control larger than the parent stays at the top-left.
				pLeft = (cW - Me.Width) / 2
				pTop = (cH - Me.Height) / 2

				If pLeft < 0 Then pLeft = 0
				If pTop < 0 Then pTop = 0

				Me.Left = pLeft
				Me.Top = pTop

				Me.Visible = True

			Catch ex As Exception
			End Try
		End If

	End Sub

	'---------------------------------------------------------------
	' Event handlers
	'---------------------------------------------------------------
	Private Sub Form_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
		' The picture box starts at zero size so nothing shows before ApplySizeMode sizes it.
		Me.PictureBox1.Width = 0
		Me.PictureBox1.Height = 0
		Me.ApplySizeMode()

		AddHandler Me.PictureBox1.DoubleClick, AddressOf si_DoubleClick
		AddHandler Me.PictureBox1.MouseDown, AddressOf PictureBox1_MouseDown
		AddHandler Me.PictureBox1.MouseUp, AddressOf PictureBox1_MouseUp
		AddHandler Me.PictureBox1.Paint, AddressOf PictureBox1_Paint
	End Sub

	Dim bmpEx As Drawing.Bitmap
	Dim gEx As Drawing.Graphics

	''' <summary>
	''' Path of every mark made in edit mode; ApplyEdits leaves it in place and each paint redraws
	''' it.
	''' </summary>
	Dim gpEx As New Drawing2D.GraphicsPath
	Private Sub PictureBox1_MouseDown(ByVal Sender As System.Object, ByVal [Event] As System.Windows.Forms.MouseEventArgs)
		If [Event].Button = MouseButtons.Left Then
			' Starts a new figure so the next mark is not joined to the previous one.
			Me.gpEx.StartFigure()
		End If
	End Sub
	Private Sub PictureBox1_MouseUp(ByVal Sender As System.Object, ByVal [Event] As System.Windows.Forms.MouseEventArgs)
		' Marks are recorded only in edit mode; a plain click or double-click leaves the picture as it is.
		If [Event].Button = MouseButtons.Left And Me.bEditMode Then
			Try
				' A zero-length line at the release point records one mark; the invalidate below
				' runs for any button so Paint redraws the path.
				Me.gpEx.AddLine([Event].X, [Event].Y, [Event].X, [Event].Y)
				bEditModify = True
			Catch
				MsgBox("No way, Hose!")
			End Try
		End If
		Me.PictureBox1.Invalidate()
	End Sub
	Dim cDraw As Color
	Dim nAlpha As Integer = 100
	Dim nWidth As Single = 1.0!
	Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
		Try
			Me.cDraw = Color.Black
			Me.nAlpha = 100
			' Black at alpha 100 of 255 gives a see-through pen one pixel wide; colour and alpha
			' are reset on every paint.
			Dim dPen As New Drawing.Pen(Color.FromArgb(Me.nAlpha, Me.cDraw), Me.nWidth)
			Try
				' The path is drawn on screen first, then onto gEx; the outer Catch swallows any
				' exception from either, while Finally still disposes the pen.
				e.Graphics.DrawPath(dPen, Me.gpEx)
				Me.gEx.DrawPath(dPen, Me.gpEx)
			Finally
				dPen.Dispose()
			End Try
		Catch
		End Try

	End Sub

	Private Sub si_DoubleClick(ByVal Sender As Object, ByVal E As EventArgs)
		' Forwards the picture box's double-click as DoubleClicked with a new EventArgs, so Sender
		' is the inner picture box.
		RaiseEvent DoubleClicked(Sender, New EventArgs)
	End Sub


End Class
