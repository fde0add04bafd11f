''' <summary>
''' Draws a round network-node marker whose look follows its type and status. Setting Type or Status
''' runs SetIcon, which picks an icon file under the application's Icon folder and in most cases
''' redraws through UpdateGraphics. UpdateGraphics paints the background, label, MAC tail, icon and
''' border into an off-screen buffer, then copies the finished frame onto the control in one step.
''' The Paint handler sends every repaint through UpdateGraphics. FlashObject briefly turns the
''' background red, and a timer tick turns it back.
''' </summary>
Public Class Oggetto
    Inherits System.Windows.Forms.Control

#Region "Campi"
    Private m_preso As Boolean
    Private m_Status As Byte

    ''' <summary>
    ''' Full path of the icon to draw. It stays empty until SetIcon chooses a path.
    ''' </summary>
    Private nomeicona As String = ""

    ''' <summary>
    ''' Text drawn on the control; the value "COO" hides both this label and the MAC text.
    ''' </summary>
    Private m_label As String = "Label"
    Private m_locked As Boolean
    Private m_ID As Integer
    Private m_mac As String
    Private m_idlogic As String
    Private m_ShowOnlyIDLogic As Boolean
    ''' <summary>
    ''' Node kind read by SetIcon: 1 selects the sensor set, 5 the NET_GHOST set, and anything else
    ''' the plain or coordinator set. UpdateGraphics can force it to 1.
    ''' </summary>
    Private m_type As Integer

    Private m_OriginalPosition As System.Drawing.Point
    Private m_OffsetMouse As System.Drawing.Point

    Private m_SpecialBackColor As Color
    Private m_MaxEndDevicenumber As Integer
    Private m_ShortAddress As Integer

#End Region
    Private WithEvents Timer As New System.Timers.Timer
    ''' <summary>
    ''' True from FlashObject until the next timer tick. While it is set, UpdateGraphics fills the
    ''' background red.
    ''' </summary>
    Private eccita As Boolean = False
    Public Sub New(ByVal MaxEndDeviceNumber As Integer, ByVal ShortAddress As Integer)
        Me.InitializeComponent()
        Me.SetStyle(ControlStyles.ResizeRedraw Or _
                    ControlStyles.SupportsTransparentBackColor Or _
                    ControlStyles.AllPaintingInWmPaint Or _
                    ControlStyles.UserPaint, True)
        ' The ellipse uses the Width and Height current at construction. No code here rebuilds the
        ' region on resize; ResizeRedraw only triggers a repaint.
        Dim gp As New System.Drawing.Drawing2D.GraphicsPath
        gp.AddEllipse(New Rectangle(0, 0, Width, Height))
        Me.Region = New System.Drawing.Region(gp)
        Me.m_MaxEndDevicenumber = MaxEndDeviceNumber
        Me.m_ShortAddress = ShortAddress
    End Sub

#Region "Proprieta"
    Public Property OriginalPosition() As System.Drawing.Point
        Get
            Return m_OriginalPosition
        End Get
        Set(ByVal value As System.Drawing.Point)
            m_OriginalPosition = value
        End Set
    End Property
    Public Property OffsetMouse() As System.Drawing.Point
        Get
            Return m_OffsetMouse
        End Get
        Set(ByVal value As System.Drawing.Point)
            m_OffsetMouse = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the integer type as text. CInt throws on text that isn't numeric, such as "abc",
    ''' while "5" selects the ghost icon set. Each set reruns SetIcon.
    ''' </summary>
    Public Property Type() As String
        Get
            Return m_type
        End Get
        Set(ByVal value As String)
            m_type = CInt(value)
            SetIcon()
        End Set
    End Property

    Public Property MAC() As String
        Get
            Return m_mac
        End Get
        Set(ByVal value As String)
            m_mac = value
        End Set
    End Property

    Public Property ShowOnlyIDLogic() As Boolean
        Get
            Return m_ShowOnlyIDLogic
        End Get
        Set(ByVal value As Boolean)
            m_ShowOnlyIDLogic = value
        End Set
    End Property

    Public Property LogicIDLabel() As String
        Get
            Return m_idlogic
        End Get
        Set(ByVal value As String)
            ' An empty string is stored as "0", which is the integer 0 converted to text. Before
            ' the first set, the getter returns Nothing.
            If value <> "" Then
                m_idlogic = value
            Else
                m_idlogic = 0
            End If
        End Set

    End Property

    Public Property SHORTLabel() As String
        Get
            Return m_label
        End Get
        Set(ByVal value As String)
            m_label = value
        End Set
    End Property

    Public Property Preso() As Boolean
        Get
            Return m_preso
        End Get
        Set(ByVal value As Boolean)
            m_preso = value
        End Set
    End Property

    Public Property Status() As Byte
        Get
            Return m_Status
        End Get
        Set(ByVal value As Byte)
            m_Status = value
            ' Goes through SetIcon, which redraws for every type except 5.
            SetIcon()
        End Set
    End Property


    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Chooses the icon path from m_type and Status. A status with no matching case keeps the
    ''' previous path, except for OBJ0, whose Case Else falls back to COO_NORMAL. Some statuses
    ''' share the red icon: 1 and 4 in the sensor and plain sets, and 1 and 3 in the ghost set.
    ''' </summary>
    Private Sub SetIcon()
        Select Case m_type
            Case 5
                Select Case Status
                    Case 1
                        nomeicona = Application.StartupPath & "\Icon\NET_GHOST_RED.ico"
                    Case 2
                        nomeicona = Application.StartupPath & "\Icon\NET_GHOST_GREEN.ico"
                    Case 3
                        nomeicona = Application.StartupPath & "\Icon\NET_GHOST_RED.ico"
                    Case 4
                        nomeicona = Application.StartupPath & "\Icon\NET_GHOST_YELLOW.ico"
                    Case 5 'Selected
                        nomeicona = Application.StartupPath & "\Icon\NET_GHOST_SEL.ico"
                End Select
                ' Returns without redrawing, so a ghost icon change appears only on the next Paint
                ' or UpdateGraphics call.
                Exit Sub
            Case 1 'Sensor
                Select Case Status
                    Case 1
                        nomeicona = Application.StartupPath & "\Icon\NET_SENSOR_RED.ico"
                    Case 2
                        nomeicona = Application.StartupPath & "\Icon\NET_SENSOR_GREEN.ico"
                    Case 3
                        nomeicona = Application.StartupPath & "\Icon\NET_SENSOR_YELLOW.ico"
                    Case 4
                        nomeicona = Application.StartupPath & "\Icon\NET_SENSOR_RED.ico"
                    Case 5 'Selected
                        nomeicona = Application.StartupPath & "\Icon\NET_SENSOR_SEL.ico"
                End Select
                ' Passing True keeps the khaki end-device background.
                UpdateGraphics(True)
                Exit Sub
            Case Else
                ' The control named OBJ0 gets the coordinator icons. Exit Select leaves the outer
                ' Select, so the NET_ cases below are skipped and the final UpdateGraphics still
                ' runs.
                If Me.Name = "OBJ0" Then
                    Select Case Status
                        Case 2
                            nomeicona = Application.StartupPath & "\Icon\COO_NORMAL.ico"
                        Case 5
                            nomeicona = Application.StartupPath & "\Icon\COO_SEL.ico"
                        Case 3
                            nomeicona = Application.StartupPath & "\Icon\COO_YELLOW.ico"
                        Case Else
                            nomeicona = Application.StartupPath & "\Icon\COO_NORMAL.ico"
                    End Select
                    Exit Select
                End If
                Select Case Status
                    Case 1
                        nomeicona = Application.StartupPath & "\Icon\NET_RED.ico"
                    Case 2
                        nomeicona = Application.StartupPath & "\Icon\NET_GREEN.ico"
                    Case 3
                        nomeicona = Application.StartupPath & "\Icon\NET_YELLOW.ico"
                    Case 4
                        nomeicona = Application.StartupPath & "\Icon\NET_RED.ico"
                    Case 5 'Selected
                        nomeicona = Application.StartupPath & "\Icon\NET_SEL.ico"
                End Select
        End Select
        Me.UpdateGraphics()
    End Sub

    Public Sub FlashObject()
        ' The old timer is discarded. Assigning a new instance to the WithEvents field reattaches
        ' the Handles clause of TimerFlash to it, so each call gets a fresh tick.
        Timer.Dispose()
        Timer = New System.Timers.Timer
        ' The red lasts about 100 ms, because the first Elapsed stops the timer and clears the
        ' flag.
        Timer.Interval = 100
        Timer.SynchronizingObject = Me
        eccita = True
        Timer.Start()
        Me.UpdateGraphics()
    End Sub

    ''' <summary>
    ''' SynchronizingObject makes the timer raise Elapsed on the control's own thread, so this redraw
    ''' runs on the UI thread.
    ''' </summary>
    Private Sub TimerFlash(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer.Elapsed
        Timer.Stop()
        ' Together with Stop, this leaves the timer unable to redraw again. FlashObject builds a
        ' new timer for the next flash.
        RemoveHandler Timer.Elapsed, AddressOf Me.TimerFlash
        eccita = False
        Me.UpdateGraphics()
    End Sub

    ''' <summary>
    ''' Draws onto a buffer allocated from a Graphics created for the control, not from the Paint
    ''' event's Graphics. The font, brushes, icon, pen, buffer and Graphics are all created per call
    ''' and disposed before returning.
    ''' </summary>
    Public Sub UpdateGraphics(Optional ByVal IsEndDevice As Boolean = False)
        Dim myfont As New Font("Courier New", 8.0!, FontStyle.Regular)
        Dim mybrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim mybrushng As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Red)
        Dim punto As New PointF

        Dim bg As BufferedGraphicsContext = BufferedGraphicsManager.Current
        ' ... sets the same size as the current drawing surface
        Dim gr As Graphics = Me.CreateGraphics()
        Dim my_bg As BufferedGraphics = bg.Allocate(gr, Me.DisplayRectangle)

        ' A True argument also sets m_type to 1 for good. Later calls without the argument,
        ' including those from Paint, then stay khaki, and SetIcon uses the sensor set.
        If IsEndDevice Or (m_type = 1) Then
            my_bg.Graphics.Clear(Color.Khaki)
            m_type = 1
        Else
            my_bg.Graphics.Clear(Color.White)
        End If
        ' A second clear in red overrides either background during a flash.
        If eccita Then my_bg.Graphics.Clear(Color.Red)

        If m_label <> "COO" Then
            punto.X = 10
            punto.Y = 17
            my_bg.Graphics.DrawString(m_label, myfont, mybrush, punto)
            punto.X = 2
            punto.Y = 27
            ' Only the MAC's last six characters are drawn; the stored MAC stays whole.
            my_bg.Graphics.DrawString(Microsoft.VisualBasic.Strings.Right(m_mac, 6), myfont, mybrushng, punto)
        End If

        ' When no icon path has been chosen yet, Render is skipped, so nothing drawn above reaches
        ' the screen.
        If nomeicona <> "" Then
            ' The icon file is read from disk on every redraw, and the Icon constructor throws
            ' here if the file is missing.
            Dim Icona As New System.Drawing.Icon(nomeicona)
            Dim mypen As New System.Drawing.Pen(Color.BurlyWood)
            my_bg.Graphics.DrawIcon(Icona, New Rectangle(10, 2, 30, 30))
            ' The border is inset by one pixel so it sits inside the elliptical region. On a
            ' 50-by-50 control, it is a 48-by-48 ellipse starting at 1,1.
            my_bg.Graphics.DrawEllipse(mypen, 1, 1, Me.Width - 2, Me.Height - 2)
            my_bg.Render()
            Icona.Dispose()
            mypen.Dispose()
        End If

        mybrush.Dispose()
        mybrushng.Dispose()
        myfont.Dispose()

        my_bg.Dispose()
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Ignores the supplied Graphics and redraws with the default False argument.
    ''' </summary>
    Private Sub Oggetto_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        UpdateGraphics()
    End Sub

    ''' <summary>
    ''' Returns False for any two numbers, and neither argument is read. Inside UpdateGraphics, the
    ''' parameter of the same name hides this function.
    ''' </summary>
    Private Function IsEndDevice(ByVal num1 As Integer, ByVal num2 As Integer) As Boolean
        Return False
    End Function

End Class
