' Holds the program's settings: FTP server, user, password and path, the file name, an upload
' flag, the interval, and a text label with its font and colours. The values live in private
' fields behind plain properties. Load fills the fields from an XML file written by Save, or falls
' back to LoadDefaultSettings. Both use a DataSet with one table, "Nastaveni", holding one row.
' Font and colours go through the converters below as invariant strings, so Save and Load must
' list the same column names.
Imports System.IO

Public Class clsCfg

  ' Konfiguracni trida programu

  Private mvar_FTP_server As String ' FTP server
  Private mvar_User       As String ' Uzivatel pro FTP server
  Private mvar_Password   As String ' Heslo pro FTP server
  Private mvar_Path       As String ' Cesta na FTP serveru pro ulozeni obrazku
  Private mvar_FileName   As String ' Nazev souboru
  Private mvar_FtpSend    As Boolean ' Priznak odeslani na FTP
  Private mvar_Interval   As String ' Casovy interval
  Private mvar_TextShow   As String ' Text pro zobrazeni
  Private mvar_TextNahore As Boolean ' Zobrazit text nahore ???
  Private mvar_ZobrazitCas As Boolean ' Zobrazit aktualni cas ???
  Private mvar_PreviewVideo As Boolean ' Preview videa

  ''' <summary>
  ''' These three are kept as objects in memory but stored in the XML as strings through the
  ''' converter helpers at the end of the class.
  ''' </summary>
  Private mvar_FontLabel       As Font
  Private mvar_TextForeColor   As Color
  Private mvar_TextBackground  As Color


  Public Property FTP_server() As String
    Get
      FTP_server = mvar_FTP_server
    End Get
    Set(ByVal Value As String)
      mvar_FTP_server = Value
    End Set
  End Property

  Public Property User() As String
    Get
      User = mvar_User
    End Get
    Set(ByVal Value As String)
      mvar_User = Value
    End Set
  End Property

  Public Property Password() As String
    Get
      Password = mvar_Password
    End Get
    Set(ByVal Value As String)
      mvar_Password = Value
    End Set
  End Property

  Public Property Path() As String
    Get
      Path = mvar_Path
    End Get
    Set(ByVal Value As String)
      mvar_Path = Value
    End Set
  End Property

  Public Property FileName() As String
    Get
      FileName = mvar_FileName
    End Get
    Set(ByVal Value As String)
      mvar_FileName = Value
    End Set
  End Property

   Public Property FtpSend() As Boolean
    Get
      FtpSend = mvar_FtpSend
    End Get
    Set(ByVal Value As Boolean)
      mvar_FtpSend = Value
    End Set
  End Property

  Public Property Interval() As String
    Get
      Interval = mvar_Interval
    End Get
    Set(ByVal Value As String)
      ' Val reads the leading number of the text, so the stored value is never below 15. For
      ' example, "10" becomes 15, and "abc" gives 0 and also becomes 15. The Integer 15 is turned
      ' into the string "15". "20s" gives 20 and is kept unchanged as "20s". Load sets the field
      ' directly, so values read from the file skip this lower limit.
      If (Val(Value) < 15) Then
        mvar_Interval = 15
      Else
        mvar_Interval = Value
      End If
    End Set
  End Property

  Public Property TextShow() As String
    Get
      TextShow = mvar_TextShow
    End Get
    Set(ByVal Value As String)
      mvar_TextShow = Value
    End Set
  End Property

  Public Property ZobrazitCas() As Boolean
    Get
      ZobrazitCas = mvar_ZobrazitCas
    End Get
    Set(ByVal Value As Boolean)
      mvar_ZobrazitCas = Value
    End Set
  End Property

  Public Property TextNahore() As Boolean
    Get
      TextNahore = mvar_TextNahore
    End Get
    Set(ByVal Value As Boolean)
      mvar_TextNahore = Value
    End Set
  End Property

  Public Property PreviewVideo() As Boolean
    Get
      PreviewVideo = mvar_PreviewVideo
    End Get
    Set(ByVal Value As Boolean)
      mvar_PreviewVideo = Value
    End Set
  End Property


  Public Property FontLabel() As Font
    Get
      FontLabel = mvar_FontLabel
    End Get
    Set(ByVal Value As Font)
      mvar_FontLabel = Value
    End Set
  End Property

  Public Property TextForeColor() As Color
    Get
      TextForeColor = mvar_TextForeColor
    End Get
    Set(ByVal Value As Color)
      mvar_TextForeColor = Value
    End Set
  End Property

  Public Property TextBackground() As Color
    Get
      TextBackground = mvar_TextBackground
    End Get
    Set(ByVal Value As Color)
      mvar_TextBackground = Value
    End Set
  End Property

  Public Sub Load(ByVal ConfigFile As String)
    Dim ds As New DataSet
    Dim fioSubor As FileInfo

    ' A blank or whitespace-only name and a file that does not exist are treated alike: every
    ' field gets its default value and nothing is read.
    If (Len(Trim(ConfigFile)) = 0) Then ' Neplatny nazev
      LoadDefaultSettings()
    Else
      fioSubor = New FileInfo(ConfigFile)
      If (Not fioSubor.Exists) Then
        ' neexistuje, pouzijeme vychozi nastaveni
        LoadDefaultSettings()
      Else
        ' The file must have a "Nastaveni" table with at least one row and every column named
        ' below. Only the first row is used. A missing table, row or column raises an exception
        ' here, and fields set before that point keep their new values.
        ds.ReadXml(ConfigFile)

        Dim dt As DataTable
        dt = ds.Tables("Nastaveni")
        ' Each cell is converted to the field's type on assignment. Booleans saved as
        ' "True"/"False" text are read back this way, so the cell text must be convertible.
        mvar_FTP_server = dt.Rows(0)("FTP_server")
        mvar_User = dt.Rows(0)("User")
        mvar_Password = dt.Rows(0)("Password")
        mvar_Path = dt.Rows(0)("Path")
        mvar_FtpSend = dt.Rows(0)("FtpSend")
        mvar_Interval = dt.Rows(0)("Interval")
        mvar_FileName = dt.Rows(0)("FileName")
        mvar_TextNahore = dt.Rows(0)("TextNahore")
        mvar_TextShow = dt.Rows(0)("TextShow")
        mvar_ZobrazitCas = dt.Rows(0)("ZobrazitCas")
        mvar_PreviewVideo = dt.Rows(0)("PreviewVideo")

        ' A font or colour string that cannot be parsed makes the converter throw, because the
        ' Deserialize helpers do not catch errors.
        mvar_FontLabel = DeserializeFontObject(dt.Rows(0)("FontLabel"))
        mvar_TextForeColor = DeserializeColorObject(dt.Rows(0)("TextForeColor"))
        mvar_TextBackground = DeserializeColorObject(dt.Rows(0)("TextBackground"))

      End If
    End If

  End Sub

  Public Sub LoadDefaultSettings()

    mvar_FTP_server = ""
    ' These are the same values Load uses when there is no usable file. Interval "100" is above
    ' the minimum of 15 kept by the Interval setter.
    mvar_User = "Anonymous"
    mvar_Password = ""
    mvar_Path = ""
    mvar_FtpSend = False
    mvar_Interval = "100"
    mvar_FileName = "temp.jpg"
    mvar_TextNahore = False
    mvar_TextShow = "WebCam"
    mvar_ZobrazitCas = True
    mvar_PreviewVideo = False

    mvar_FontLabel = New System.Drawing.Font("Arial", 12, System.Drawing.FontStyle.Bold)

    mvar_TextForeColor = Color.Yellow
    mvar_TextBackground = Color.Black

  End Sub

  Public Sub Save(ByVal ConfigFile As String)
    Dim ds As New DataSet

    ' A blank name only shows a message and returns, so no file is written or overwritten.
    If (Len(Trim(ConfigFile)) = 0) Then
      MsgBox("Bohužel má název souboru nulovou délku ! Data nelze uložit !")
      Exit Sub
    End If

    ' A new DataSet is built on every call. WriteXml below replaces the whole file, not just the
    ' changed values.
    ds.Tables.Add("Nastaveni")

    Dim MyTable As DataTable

    MyTable = ds.Tables("Nastaveni")
    ' Columns are added without a type, so every value is stored as text. Load relies on these
    ' names being exactly the same.
    MyTable.Columns.Add("FTP_server")
    MyTable.Columns.Add("User")
    MyTable.Columns.Add("Password")
    MyTable.Columns.Add("Path")
    MyTable.Columns.Add("FileName")
    MyTable.Columns.Add("FtpSend")
    MyTable.Columns.Add("Interval")
    MyTable.Columns.Add("TextNahore")
    MyTable.Columns.Add("TextShow")
    MyTable.Columns.Add("ZobrazitCas")
    MyTable.Columns.Add("PreviewVideo")
    MyTable.Columns.Add("FontLabel")
    MyTable.Columns.Add("TextForeColor")
    MyTable.Columns.Add("TextBackground")

    Dim row As DataRow
    ' Only one row is ever written, and it matches the Rows(0) that Load reads.
    row = MyTable.NewRow()
    MyTable.Rows.Add(row)

    row("FTP_server") = mvar_FTP_server
    row("User") = mvar_User
    row("Password") = mvar_Password
    row("Path") = mvar_Path
    row("FileName") = mvar_FileName
    row("FtpSend") = mvar_FtpSend
    row("Interval") = mvar_Interval
    row("TextNahore") = mvar_TextNahore
    row("TextShow") = mvar_TextShow
    row("ZobrazitCas") = mvar_ZobrazitCas
    row("PreviewVideo") = mvar_PreviewVideo

    ' If conversion fails, the helpers store an empty string. Load would then fail when it tries
    ' to read that empty value back.
    row("FontLabel") = SerializeFontObject(mvar_FontLabel)
    row("TextForeColor") = SerializeColorObject(mvar_TextForeColor)
    row("TextBackground") = SerializeColorObject(mvar_TextBackground)

    ds.WriteXml(ConfigFile)

  End Sub

  ' pro serializaci
  Private Function SerializeFontObject(ByVal fnt As Font) As String

    Dim fntConverter As New FontConverter
    Try
      ' Gives a culture-independent text such as a family name, size and style, which
      ' DeserializeFontObject can read back on any locale.
      Return fntConverter.ConvertToInvariantString(fnt)
    Catch
      Return String.Empty
    End Try

  End Function

  ' Pro deserializaci
  Private Function DeserializeFontObject(ByVal fnt As String) As Font

    Dim fntConverter As New FontConverter
    ' No error handling here: an empty or malformed string raises an exception, which passes up to
    ' Load.
    Return CType(fntConverter.ConvertFromInvariantString(fnt), System.Drawing.Font)

  End Function

  ' pro serializaci
  Private Function SerializeColorObject(ByVal clr As Color) As String

    Dim clrConverter As New ColorConverter
    Try
      ' The invariant form keeps the saved text the same across locales, so ColorConverter can
      ' read it back the same way.
      Return clrConverter.ConvertToInvariantString(clr)
    Catch
      Return String.Empty
    End Try

  End Function

  ' Pro deserializaci
  Private Function DeserializeColorObject(ByVal clr As String) As Color

    Dim clrConverter As New ColorConverter
    ' The boxed result is unboxed to Color. A string the converter cannot read raises an
    ' exception, which passes up to Load.
    Return CType(clrConverter.ConvertFromInvariantString(clr), System.Drawing.Color)

  End Function


End Class
