''' <summary>
''' Drives Form1 as the program joins it: its Load, its key handlers and its Paint onto a bitmap,
''' reaching its private members by reflection.
''' </summary>
Module Game
    Private Const Hidden = BindingFlags.NonPublic Or BindingFlags.Instance

    Function Start() As Form1
        Dim f As New Form1
        Run(f, "Form1_Load", f, EventArgs.Empty)
        Return f
    End Function

    ''' <summary>Starts play on a new form, every ghost frozen so that none can meet the player.</summary>
    Function Play() As Form1
        Dim f = Start()
        Press(f, " "c)
        Press(f, " "c)
        For Each g As Mover In Field(f, "ghost")
            g.counter = 1000
        Next
        Return f
    End Function

    Sub Run(ByVal f As Form1, ByVal name As String, ByVal ParamArray args() As Object)
        GetType(Form1).GetMethod(name, Hidden).Invoke(f, args)
    End Sub

    Function Field(ByVal f As Form1, ByVal name As String) As Object
        Return GetType(Form1).GetField(name, Hidden).GetValue(f)
    End Function

    Sub SetField(ByVal f As Form1, ByVal name As String, ByVal value As Object)
        GetType(Form1).GetField(name, Hidden).SetValue(f, value)
    End Sub

    Function MazeOf(ByVal f As Form1) As Maze
        Return Field(f, "mymaze")
    End Function

    Function State(ByVal f As Form1) As Form1.State
        Return Field(f, "gamestate")
    End Function

    Sub Press(ByVal f As Form1, ByVal c As Char)
        Run(f, "Form1_KeyPress", f, New KeyPressEventArgs(c))
    End Sub

    Sub Hold(ByVal f As Form1, ByVal k As Keys)
        Run(f, "Form1_KeyDown", f, New KeyEventArgs(k))
    End Sub

    ''' <summary>One frame: Form1's Paint onto a black 640x480 bitmap, returned as ARGB pixels.</summary>
    Function Paint(ByVal f As Form1) As Integer()
        Dim b As New Bitmap(640, 480)
        Using g = Graphics.FromImage(b)
            g.Clear(Color.Black)
            Run(f, "Form1_Paint", f, New PaintEventArgs(g, New Rectangle(0, 0, 640, 480)))
        End Using
        Dim d = b.LockBits(New Rectangle(0, 0, 640, 480), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Dim p(640 * 480 - 1) As Integer
        Marshal.Copy(d.Scan0, p, 0, p.Length)
        b.UnlockBits(d)
        Return p
    End Function

    ''' <summary>How many pixels in r have the titles' yellow.</summary>
    Function Yellow(ByVal p() As Integer, ByVal r As Rectangle) As Integer
        Dim n As Integer
        For y = r.Top To r.Bottom - 1
            For x = r.Left To r.Right - 1
                If p(y * 640 + x) = Color.Yellow.ToArgb() Then n += 1
            Next
        Next
        Return n
    End Function
End Module
