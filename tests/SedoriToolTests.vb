Imports Sedori_tool

Public Class SedoriToolTests
    ''' <summary>
    ''' Each instance gets its own cookie path, and the constructor points the shared
    ''' MainForm.sevenCookieFile at it. Tests that check the file's content or absence therefore see
    ''' only their own writes.
    ''' </summary>
    Private ReadOnly cookieFile As String = Path.Combine(NewDir(), "seven.txt")

    Public Sub New()
        MainForm.sevenCookieFile = cookieFile
    End Sub

    Private Shared Function Top() As Form
        ' The last entry in OpenForms is taken to be the dialog opened most recently.
        Return Application.OpenForms(Application.OpenForms.Count - 1)
    End Function

    <Fact>
    Sub MainWindowOpensBothDialogs()
        Dim seen As New List(Of String)
        Using m As New MainForm()
            ' The steps alternate between clicking a button on m and recording and cancelling the
            ' dialog it opened, then close m. The two names must be seen in this order.
            ShowWith(m,
                     Sub() Click(m, "loginbtn"),
                     Sub()
                         seen.Add(Top().Name)
                         Click(Top(), "cancelbtn")
                     End Sub,
                     Sub() Click(m, "beforebtn"),
                     Sub()
                         seen.Add(Top().Name)
                         Click(Top(), "cancel_btn")
                     End Sub,
                     Sub() m.Close())
        End Using
        Assert.Equal({"loginForm", "loginForm_before"}, seen)
    End Sub

    <Fact>
    Sub LoginFormAgreesByItselfOnTheAdultPage()
        Using f As New loginForm()
            f.seturl(Base & "adult")
            ' No step is passed, so the OK result must come from the form agreeing by itself. The
            ' cookie file then has to hold the agree value.
            Assert.Equal(DialogResult.OK, ShowWith(f))
        End Using
        Assert.Contains("agree=1", IO.File.ReadAllText(cookieFile))
    End Sub

    <Fact>
    Sub LoginFormAgreesByItselfOnTheTopPage()
        Using f As New loginForm()
            f.seturl("http://www.7netshopping.jp/")
            Assert.Equal(DialogResult.OK, ShowWith(f))
        End Using
        Assert.Contains("top=1", IO.File.ReadAllText(cookieFile))
    End Sub

    <Fact>
    Sub LoginFormWaitsOnTheLoginPageUntilContinue()
        Using f As New loginForm()
            f.seturl(Base & "login")
            Dim label As String = Nothing
            ' Three empty steps come before the fourth, which reads autolbl and clicks okbtn. The
            ' label is expected to be empty at that point.
            Assert.Equal(DialogResult.OK, ShowWith(f, Sub() Return, Sub() Return, Sub() Return,
                                                   Sub()
                                                       label = f.Controls("autolbl").Text
                                                       Click(f, "okbtn")
                                                   End Sub))
            Assert.Equal("", label)
        End Using
        Assert.Contains("login=1", IO.File.ReadAllText(cookieFile))
    End Sub

    <Fact>
    Sub LoginFormSkipWritesNothing()
        Using f As New loginForm()
            f.seturl(Base & "login")
            Assert.Equal(DialogResult.Cancel, ShowWith(f, Sub() Click(f, "cancelbtn")))
        End Using
        ' Cancelling must not create the cookie file at all.
        Assert.False(IO.File.Exists(cookieFile))
    End Sub

    <Fact>
    Sub BeforeFormSavesTheCategoryCookie()
        Using f As New loginForm_before()
            ' The category button is clicked before cmake_btn, which must give OK and write the
            ' category cookie.
            Assert.Equal(DialogResult.OK, ShowWith(f, Sub() Click(f, "adult1_btn"), Sub() Click(f, "cmake_btn")))
        End Using
        Assert.Contains("cat=1", IO.File.ReadAllText(cookieFile))
    End Sub

    <Fact>
    Sub BeforeFormCloseWritesNothing()
        Using f As New loginForm_before()
            Assert.Equal(DialogResult.Cancel, ShowWith(f, Sub() Click(f, "cancel_btn")))
        End Using
        Assert.False(IO.File.Exists(cookieFile))
    End Sub

    <Fact>
    Sub JcodeNamesTheEncoding()
        ' The same Japanese text is encoded four ways, and each byte form must map to its encoding
        ' name. ASCII in UTF-16 gives Unicode, and bytes that match none of these give Nothing.
        Dim sample As String = "日本語の文字コードを判定します"
        Assert.Equal("UTF-8", Jcode.GetCode(Text.Encoding.UTF8.GetBytes(sample)))
        Assert.Equal("Shift-JIS", Jcode.GetCode(Text.Encoding.GetEncoding("shift_jis").GetBytes(sample)))
        Assert.Equal("EUC-JP", Jcode.GetCode(Text.Encoding.GetEncoding("euc-jp").GetBytes(sample)))
        Assert.Equal("JIS", Jcode.GetCode(Text.Encoding.GetEncoding("iso-2022-jp").GetBytes(sample)))
        Assert.Equal("Unicode", Jcode.GetCode(Text.Encoding.Unicode.GetBytes("abc")))
        Assert.Null(Jcode.GetCode({0, 1, 2, 255}))
    End Sub

    <Fact>
    Sub WebClientExSendsBackTheCookieTheServerSet()
        ' The container keeps the id cookie set by the first request, so the second request sends
        ' it back and the echo page shows it.
        Using c As New WebClientEx With {.CookieContainer = New CookieContainer()}
            c.DownloadString(Base & "setcookie")
            Assert.Contains("Cookie=id=42" & vbLf, c.DownloadString(Base & "echo"))
        End Using
    End Sub
End Class
