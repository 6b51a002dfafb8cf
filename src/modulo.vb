''' <summary>
''' Holds the program's shared state and the helpers used across forms. LoadConfig reads every
''' setting from the per-user settings store under app_name into these globals, and SaveConfig
''' writes them back. Units work by factor: SetUnitConstants sets the coefficients that ToUserUnits
''' and ToSystemUnits apply. Interface text comes from a language file that LoadLanguage reads into
''' msg, and ChangeLanguage then applies it to a form's controls. The machine is driven by
''' SendCommand, which sends 4-byte frames over the serial link. SendCommand does nothing while
''' frmMain.cargando is set, and SaveConfig does nothing while that flag is set either.
''' </summary>
Module modulo
    ''' <summary>
    ''' Every GetSetting and SaveSetting call in this module uses this as its application key, so
    ''' changing it hides all stored configuration.
    ''' </summary>
    Public Const app_name As String = "ShockAnalyzer21"
    Public Const version_software As String = "2.1.5"
    Public Const fecha_software As String = "14-MAY-2018"
    Public version As Single
    Public enable_simul As Integer
    Public frmConfiguracion_ As frmConfiguracion
    Public frmRunning_ As frmRunning
    Public fauto As frmAuto
    Public frmRunning_visible As Boolean
    ''' <summary>
    ''' This is the current working folder for tests. LoadConfig reads it from main/path, ChangeDir
    ''' replaces it after a successful ChDir, and SaveConfig stores it back.
    ''' </summary>
    Public ruta As String

    'Registry
    Public Declare Function RegCreateKey Lib "advapi32.dll" Alias "RegCreateKeyA" (ByVal _
                    hKey As Integer, ByVal lpSubKey As String, ByRef phkResult _
                    As Integer) As Integer

    Public Declare Function RegSetValue Lib "advapi32.dll" Alias "RegSetValueA" (ByVal _
                    hKey As Integer, ByVal lpSubKey As String, ByVal dwType As _
                    Integer, ByVal lpData As String, ByVal cbData As Integer) As _
                    Integer

    Public Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" _
           (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer

    'const for the usage of the RegisterExtension procedure
    Public Const HKEY_CLASSES_ROOT As Integer = -2147483648
    ''' <summary>
    ''' This is the string value type passed to RegSetValue, so each default value below is written
    ''' as text.
    ''' </summary>
    Public Const REG_SZ As Integer = 1

    ''' <summary>
    ''' Maps the .shkx extension to the "shkx" class, then gives that class a description, an icon
    ''' and an open command. CurDir is read when the call runs, and ChangeDir moves the working
    ''' directory. The icon and program paths therefore point into whatever folder is current at
    ''' that moment.
    ''' </summary>
    Public Sub RegisterExtension()

        RegSetValue(HKEY_CLASSES_ROOT, ".shkx", REG_SZ, "shkx", 0)
        RegSetValue(HKEY_CLASSES_ROOT, "shkx", REG_SZ, "ShockAbsorber Test File (linear)", 0)

        'Icon of the new file type
        RegSetValue(HKEY_CLASSES_ROOT, "shkx\DefaultIcon", REG_SZ, CurDir() & "\prilavik.ico", 0)


        ' The shell replaces %1 with the path of the file being opened.
        RegSetValue(HKEY_CLASSES_ROOT, "shkx\shell\open\command", REG_SZ, CurDir() & "\ShockAnalyzer.exe %1", 0)

    End Sub


    ''' <summary>
    ''' The return codes are ignored, so keys that are already gone cause no error.
    ''' </summary>
    Public Sub DesRegistraExtension()
        RegDeleteKey(HKEY_CLASSES_ROOT, ".shkx")
        ' A key that has subkeys is not deleted, so they go first.
        RegDeleteKey(HKEY_CLASSES_ROOT, "shkx\shell\open\command")
        RegDeleteKey(HKEY_CLASSES_ROOT, "shkx\shell\open")
        RegDeleteKey(HKEY_CLASSES_ROOT, "shkx\shell")
        RegDeleteKey(HKEY_CLASSES_ROOT, "shkx\DefaultIcon")
        RegDeleteKey(HKEY_CLASSES_ROOT, "shkx")
    End Sub

    ''' <summary>
    ''' LoadConfig and SaveConfig match these members to option buttons by literal strings in the
    ''' "optionx" setting. A new member needs a string and a button in both methods.
    ''' </summary>
    Public Enum mode
        FP = 0 'fuerza-posicion
        FVP = 1 'fuerza-velocidad-posicion
        FV = 2 'fuerza--velocidad
        FPT = 3 'fuerza-posincion-temperatura
        FVT = 4 'fuerzavelocidad-temperatura
        PFV = 5 'posicion-fuerza-velocidad
    End Enum


    Public Enum UT
        FORCE
        POS
        VEL
        TEMP
        SLOPE
    End Enum


    ''' <summary>
    ''' This value is stored as a number through peak_max, so the order of the members fixes the
    ''' values already saved.
    ''' </summary>
    Public Enum PEAK_MAX_TYPE
        PM_MAXIMUM
        PM_TURN

    End Enum

    Public Enum P_USER
        OPE 'operador
        ENG 'ingeniero
        ADM
    End Enum

    Public reset_max As Boolean

    ''' <summary>
    ''' InitUserLabels fills this with the caller's array itself, not a copy.
    ''' </summary>
    Public user_s() As String
    Public passEnabled As Boolean
    Public single_test As Short
    Public puerto As Short
    'colores
    Public background_color As Long
    Public dotlines_color As Long
    Public temp_color As Long
    Public enable_change_dir As Integer
    Public wait_stable_speed As Integer
    Public last_speed_UU As Single
    Public dyno_name As String
    Public serie As Boolean
    Public todas_las_zonas As Boolean
    Public test As Boolean
    Public semaforo As Boolean
    Public new_multi_test As String
    Public new_target_speeds As String
    Public appdir As String

    ''' <summary>
    ''' The array has 9 rows and 3 columns. CargarColor fills columns 0 and 1 of rows 0 to 7, and
    ''' ColorCanal never indexes past row 7.
    ''' </summary>
    Public colores(8, 2) As Long
    'configuracion
    Public idioma As String
    Public apaisado As Short
    Public print_temperature As Short
    Public tabla As Short
    Public logo As Short
    Public color_print As Short
    Public invert_cell As Short
    Public loadcell_zero As Long
    Public position_zero As Long

    ''' <summary>
    ''' This holds the language text, indexed from 1 by line order in the .lan file. Controls and
    ''' forms look up their text with their Tag.
    ''' </summary>
    Public msg(250) As String
    Public comp_spring As Short
    Public autosave As Short
    'procedimientos
    Public vfd_maxspeed_ms As Integer
    Public min_PWM As Integer

    Public export_raw As Short
    Public export_header As Short
    Public show_turn_marks As Short

    Public change As Boolean = False
    Public thr_filter As Integer = 0
    ''' <summary>
    ''' This has MAX_FILTER + 1 elements, which is why LoadConfig caps thr_filter at MAX_FILTER.
    ''' </summary>
    Public pos_filter(MAX_FILTER) As Single
    Public subtest_filter As Integer = -1

    ''' <summary>
    ''' First sets the built-in colors, then overrides each one with the "color" section of the
    ''' settings.
    ''' </summary>
    Public Sub CargarColor()
        colores(0, 0) = 1048816
        colores(1, 0) = 6316256
        colores(2, 0) = 5243088
        colores(3, 0) = 7340224
        colores(4, 0) = 9437360
        colores(5, 0) = 11534512
        colores(6, 0) = 13631664
        colores(7, 0) = 15728816

        colores(0, 1) = 15732752
        colores(1, 1) = 14692400
        colores(2, 1) = 13647936
        colores(3, 1) = 12603472
        colores(4, 1) = 11559008
        colores(5, 1) = 11563120
        colores(6, 1) = 11567232
        colores(7, 1) = 11571344

        Dim i As Short
        Dim s As String
        ' UBound(colores, 1) is 8, so the loop covers rows 0 to 7. The keys are "color00" to
        ' "color07" for column 0 and "1color00" to "1color07" for column 1.
        For i = 0 To UBound(colores, 1) - 1
            s = "color" & Format(i, "00")
            ' The built-in value is passed as hex text, so a missing key keeps it. The "&H" prefix
            ' and the trailing "&" make Val read the text as a hexadecimal Long.
            colores(i, 0) = Val("&H" & GetSetting(app_name, "color", s, Hex(colores(i, 0))) & "&")
            colores(i, 1) = Val("&H" & GetSetting(app_name, "color", "1" & s, Hex(colores(i, 1))) & "&")
        Next i

        ' These three have no built-in variable, so their defaults are literal hex strings.
        dotlines_color = Val("&H" & GetSetting(app_name, "color", "dotline", "008000") & "&")
        background_color = Val("&H" & GetSetting(app_name, "color", "background", "FFFFFF") & "&")
        temp_color = Val("&H" & GetSetting(app_name, "color", "temperature", "0040FF") & "&")
    End Sub

    ''' <summary>
    ''' "And 7" wraps any test number onto the 8 color rows; test 9, for example, uses row 1. The
    ''' value i selects the color column.
    ''' </summary>
    Public Function ColorCanal(ByRef ensayo As Short, ByVal i As Integer) As Long
        ColorCanal = colores(ensayo And 7, i)
    End Function


    ''' <summary>
    ''' Builds a pattern of "0", a point, and one "0" per decimal. For example, 2 decimals gives
    ''' "0.00", so 3.14159 becomes "3.14". Zero or negative decimals give "0", which formats a whole
    ''' number.
    ''' </summary>
    Public Function myFormat(ByVal numero As Object, ByVal decimales As Integer) As String
        Dim f As String
        Dim n As String
        f = "0"
        If decimales > 0 Then f = "0."

        While decimales > 0
            f = f & "0"
            decimales = decimales - 1
        End While

        ' A locale that writes a decimal comma is turned back to a point, so the text always uses
        ' ".".
        n = Replace(Format(numero, f), ",", ".")
        myFormat = n
    End Function


    'devuelve el mejor step para el bucle de actualizacion
    Public Function CalcStep(ByRef numero) As Single
        ' The tests run from the largest threshold to the smallest, and each later match
        ' overwrites s. The smallest threshold at or above numero therefore wins, so keep that
        ' order when adding steps. 180 gives 20, 1000 gives 100, above 40000 gives
        ' 5000, and zero or negative gives 0.001.
        Dim s As Single
        s = 5000
        If numero <= 40000 Then s = 3000
        If numero <= 15000 Then s = 2000
        If numero <= 10000 Then s = 1000
        If numero <= 5000 Then s = 500
        If numero <= 2000 Then s = 250
        If numero <= 1200 Then s = 100
        If numero <= 500 Then s = 50
        If numero <= 220 Then s = 20
        If numero <= 150 Then s = 15
        If numero <= 100 Then s = 10
        If numero <= 50 Then s = 5
        If numero <= 20 Then s = 2
        If numero <= 10 Then s = 1
        If numero <= 5 Then s = 0.5
        If numero <= 2 Then s = 0.2
        If numero <= 1 Then s = 0.1
        If numero <= 0.5 Then s = 0.05
        If numero <= 0.2 Then s = 0.02
        If numero <= 0.1 Then s = 0.01
        If numero <= 0.05 Then s = 0.005
        If numero <= 0.02 Then s = 0.002
        If numero <= 0.01 Then s = 0.001

        CalcStep = s
    End Function


    ''' <summary>
    ''' Splits s0 at the first c. s0 keeps the part before it and s1 gets everything after it,
    ''' including any later separators. For example, "Start~Run test" with "~" gives "Start" and
    ''' "Run test". Without a separator, s0 is unchanged and s1 is "". Overloads by signature with
    ''' the Function parse below.
    ''' </summary>
    Public Sub parse(ByRef s0 As String, ByRef s1 As String, ByRef c As String)
        'saca la ultima parte de una cadena. c es el separador
        Dim i As Short
        s1 = ""
        i = InStr(s0, c)
        If i > 0 Then
            s1 = Mid$(s0, i + 1)
            s0 = Left$(s0, i - 1)
        End If
    End Sub


    ''' <summary>
    ''' The system units are the ones whose coefficient is 1: kilograms, millimetres and degrees
    ''' Celsius. Each Select sets a factor that ToUserUnits multiplies by. A unit index outside 0 to
    ''' 2 leaves the earlier factors in place.
    ''' </summary>
    Public Sub SetUnitConstants()

        'ajusta los coeficientes para las unidades del sistema creadas en base al S.I.
        coef_temp = 1
        Select Case unitsForce
            Case 0 : coef_force = 9.8
                str_force = "N" : dec_force = 0
                dec_spring = 3 : str_spring = "N/m"
            Case 1 : coef_force = 1
                str_force = "Kg" : dec_force = 1
                dec_spring = 5 : str_spring = "Kg/mm"
            ' This case does not set dec_force, so the force decimals stay as they were before the
            ' call.
            Case 2 : coef_force = 2.2272756
                str_force = "Lbs"
                dec_spring = 4 : str_spring = "Lb/in"
        End Select

        Select Case unitsVel
            ' Position and speed share coef_speed because both are scaled by the same length unit.
            ' For example, 250 mm/s shown in m/s is 0.25.
            Case 0 : coef_speed = 0.001 : str_pos = "m" : str_speed = "m/s" : dec_speed = 3
            Case 1 : coef_speed = 1 : str_pos = "mm" : str_speed = "mm/s" : dec_speed = 1
            Case 2 : coef_speed = 0.03937008 : str_pos = "in" : str_speed = "in/s" : dec_speed = 2
        End Select

        Select Case unitsTemp
            Case 0 : str_temp = "ºC" : coef_temp = 1 : offset_temp = 0
            ' This block runs after the force block, so choosing Fahrenheit also sets dec_force to
            ' 1 whatever force unit is chosen.
            Case 1 : str_temp = "ºF" : coef_temp = 1.8 : offset_temp = 32 : dec_force = 1
        End Select

    End Sub


    ''' <summary>
    ''' Applies the loaded language to a form and all nested controls. The form's own Tag sets its
    ''' title. Each child's Tag indexes msg, and the text found there is split at "~" into a caption
    ''' and a tooltip.
    ''' </summary>
    Public Sub ChangeLanguage(ByRef f As Form)
        Dim ctl As Control
        Dim c As Control
        Dim tag As String
        Dim tooltip_text As String
        Dim captions As New Collection

        tag = ""
        tooltip_text = ""
        'captura el caption desde el tag
        If f.Tag <> "" Then f.Text = msg(f.Tag)
        captions.Add(f)
        ' The Collection works as a breadth-first queue. Item 1 is processed and then removed, and
        ' any container found on the way is appended, so nested panels are reached without
        ' recursion.
        While captions.Count > 0
            c = captions.Item(1)
            For Each ctl In c.Controls
                ' A failing Tag lookup or tooltip call jumps to sigctl. That control is skipped,
                ' but its children are still queued.
                On Error GoTo sigctl

                tag = ctl.Tag
                If tag <> "" Then
                    tag = msg(tag)
                    ' A msg entry "~Hint" sets only the tooltip, and "Caption" with no "~" sets
                    ' only the text.
                    parse(tag, tooltip_text, "~")
                    If tag <> "" Then ctl.Text = tag
                    ' The form is reached late-bound, so this needs a form that exposes a ToolTip
                    ' member; otherwise the error handler skips it.
                    If tooltip_text <> "" Then CObj(f).ToolTip.SetToolTip(ctl, tooltip_text)
                End If
sigctl:
                On Error GoTo 0
                'si tiene window, e introduce dentro de la collection
                If Not ctl.Controls Is Nothing Then
                    If ctl.Controls.Count > 0 Then captions.Add(ctl)
                End If
            Next
            captions.Remove(1)
        End While
    End Sub

    ''' <summary>
    ''' Meant for KeyPress handlers. KeyAscii is changed in place, so a comma typed in a number
    ''' field arrives as a decimal point.
    ''' </summary>
    Public Sub enter(ByRef KeyAscii As Short)
        'cambia las comas por puntos de forma global
        If KeyAscii = Asc(",") Then KeyAscii = Asc(".")
        If KeyAscii = 13 Then
            ' Enter becomes Tab, which moves focus to the next control. Setting KeyAscii to 0
            ' swallows the original key.
            SendKeys.Send(vbTab)
            KeyAscii = 0
            Exit Sub
        End If
    End Sub

    Private Sub DirIdiomas(ByRef path As String)
        Dim ruta As String
        ruta = Dir(path)
        While ruta <> ""

            ruta = Dir()
        End While
    End Sub

    ''' <summary>
    ''' Reads "&lt;idioma&gt;.lan" from appdir. The n-th line ended by CR LF fills msg(n), starting
    ''' at 1, with the text after the line's first ";". For example, "12;Start" stores "Start". A
    ''' line with no ";" is stored whole, because InStr returns 0.
    ''' </summary>
    Public Sub LoadLanguage()
        Dim strFile As String
        Dim str_l As String
        Dim yes As Short
        Dim lang As Short
        On Error GoTo fin
        If idioma = "" Then idioma = "English"
        ' File number 1 is also used by CargarINIspeed_data, so the two cannot have files open at
        ' the same time.
        FileOpen(1, appdir & "\" & idioma & ".lan", OpenMode.Input)
        strFile = InputString(1, LOF(1))
        FileClose(1)
        yes = InStr(strFile, Chr(13) & Chr(10))
        While yes > 0
            str_l = Left$(strFile, yes - 1)
            strFile = Mid$(strFile, yes + 2)

            yes = InStr(str_l, ";")
            lang = lang + 1
            msg(lang) = Mid$(str_l, yes + 1)
            yes = InStr(strFile, Chr(13) & Chr(10))
        End While
' Any error, such as a missing file or a line past msg(250), ends loading silently. The entries
' already read are kept.
fin:
    End Sub

    ''' <summary>
    ''' Selects the whole text of a TextBox on focus so typing replaces it. Other control types are
    ''' ignored.
    ''' </summary>
    Public Sub foco(ByRef ctl As Control)
        If Not TypeOf ctl Is TextBox Then Exit Sub
        CType(ctl, TextBox).SelectionStart = 0
        CType(ctl, TextBox).SelectionLength = Len(ctl.Text)
    End Sub

    Public speed_data(MAX_FILTER) As Single
    ''' <summary>
    ''' Reads every value in speed_data.ini in order into speed_data, starting at index 0. Text that
    ''' is not a number becomes 0 through Val.
    ''' </summary>
    Public Sub CargarINIspeed_data()
        'carga los datos de introducidos por el usuario
        Dim n As Integer
        Dim s As String
        s = ""
        ' FileOpen is outside the Try, so a missing file raises to the caller before anything is
        ' read.
        FileOpen(1, appdir & "\speed_data.ini", OpenMode.Input)

        ' Read the data from the data file. 
        Try
            While Not EOF(1)
                Input(1, s)
                ' speed_data has MAX_FILTER + 1 slots. A value past index 20 throws, and the
                ' Finally still closes file 1.
                speed_data(n) = Val(s)
                n = n + 1
            End While
        Finally
            ' Close the file, also after a failed read.
            FileClose(1)
        End Try
    End Sub

    Public test_Name As String
    Public test_comment As String
    Public test_offset As Single
    Public test_stroke As Single
    Public test_angle As Single
    Public test_delay As Single
    Public test_sensor_length As Short
    Public test_first_loop_sample As Single


    ''' <summary>
    ''' Advances the three-character counter at the end of test_Name. "TEST_001" becomes "TEST_002",
    ''' and "TEST_999" becomes "TEST_1000". A name without a numeric tail gets "001" appended: "RUN"
    ''' becomes "RUN001", and "AB" is first padded to "AB0" and becomes "AB0001". An empty name
    ''' becomes "001".
    ''' </summary>
    Public Sub NextFileName()
        Dim s As String
        While Len(test_Name) < 3
            test_Name = test_Name & "0"
        End While
        s = Right$(test_Name, 3)
        If IsNumeric(s) Then
            s = Format(Val(s) + 1, "000")
            test_Name = Left$(test_Name, Len(test_Name) - 3)
        Else
            s = "001"
        End If
        test_Name = test_Name & s
    End Sub

    Public latest_spring_offset As Single
    Public latest_spring_slope As Single
    Public spring_test_date As Date
    Public thermocouple_offset As Short
    Public sensor_length As Single
    Public peak_max As PEAK_MAX_TYPE
    Public closed_loop As Boolean
    'constantes
    Public Const pi As Double = 3.14159265358979
    Public Const MAX_VAL As Integer = 10000
    ''' <summary>
    ''' This sizes pos_filter and speed_data and is the upper limit for thr_filter.
    ''' </summary>
    Public Const MAX_FILTER As Integer = 20
    Public Const MIN_FORCE_PK As Single = 2.0

    Public Const MIN_SPEED_PK As Single = 0.01
    Private Const MAX_PCT As Double = 0.05
    Public Const INI_THRESHOLD As Integer = 5
    ''' <summary>
    ''' SendCommand sends these as the first byte of a frame.
    ''' </summary>
    Public Const CMD_T_OFFSET = 212
    Public Const CMD_PWM = 207
    Public Const CMD_LC_ZERO = 218
    Public Const CMD_LC_SCALE = 219

    Public thickness As Integer
    Public MultiSpeedColour As Integer
    Public Kp As Integer
    Public Ki As Integer
    Public report_type As Integer
    Public tc_cold_level As Single
    Public tc_warning_level As Single
    Public tc_hazard_level As Single

    Public speed_for_warmup As Single
    Public user As Short
    Public speed_real_time As Single

    Public inc_ang As Double
    Public grosor As Integer
    Public str_pos As String
    Public coef_force As Single
    Public dec_force As Integer
    Public str_force As String
    Public coef_speed As Single
    Public dec_speed As Single
    Public str_speed As String
    Public coef_temp As Single
    Public offset_temp As Integer
    Public str_temp As String
    Public dec_spring As Integer
    Public str_spring As String

    Public unitsForce As Short
    Public unitsVel As Short
    Public unitsTemp As Short
    Public imprimiendo As Boolean

    Public modo As Integer
    Public Average As Boolean
    Public stretch As Boolean

    Public maxLengthTime As Integer

    ''' <summary>
    ''' Takes the next field from a list. It returns the text before the first c and removes that
    ''' text and the separator from cadena. With no separator left, it returns the rest and empties
    ''' cadena, so repeated calls walk "a,b,c" field by field.
    ''' </summary>
    Public Function parse(ByRef cadena As String, ByVal c As String) As String
        Dim coma As Integer
        coma = InStr(cadena, c)
        If coma > 0 Then
            parse = Left$(cadena, coma - 1)
            cadena = Mid$(cadena, coma + 1)
        Else
            parse = cadena
            cadena = ""
        End If
    End Function

    ''' <summary>
    ''' Restores the bounds that SaveWindow stored as "left,top,width,height,state". The state field
    ''' is not read back. Returns True only when a stored value exists, so the caller can choose a
    ''' default placement otherwise.
    ''' </summary>
    Public Function LoadWindow(ByVal f As Form) As Boolean
        Dim s As String
        s = GetSetting(app_name, f.Name, "window", "")
        If s <> "" Then
            f.Left = Val(parse(s, ","))
            ' A window saved while minimized reports -32000, so it is moved to 0 to stay on
            ' screen.
            If f.Left = -32000 Then f.Left = 0
            f.Top = Val(parse(s, ","))
            If f.Top = -32000 Then f.Top = 0
            f.Width = Val(parse(s, ","))
            f.Height = Val(parse(s, ","))
            LoadWindow = True
        End If

    End Function

    ''' <summary>
    ''' A hidden form keeps its earlier saved bounds rather than storing whatever its hidden state
    ''' reports.
    ''' </summary>
    Public Sub SaveWindow(ByVal f As Form)
        If f.Visible Then SaveSetting(app_name, f.Name, "window", f.Left & "," & f.Top & "," & f.Width & "," & f.Height & "," & f.WindowState)
    End Sub


    ''' <summary>
    ''' Sends a frame of key, low byte, high byte, and the XOR of those three. The value is clamped
    ''' to 0 to 65535 first. For example, key 207 with value 1000 gives 207, 232, 3, 36. Nothing is
    ''' sent unless the serial link is enabled with serie.
    ''' </summary>
    Public Sub SendCommand(ByVal key As Integer, ByVal value As Long)
        Dim lsb As Short
        Dim msb As Short
        Dim chk As Short
        ' LoadConfig sets cargando while it fills the controls, so the change handlers they
        ' trigger send nothing to the machine.
        If frmMain.cargando Then Exit Sub
        If serie Then
            If value < 0 Then value = 0
            If value > 65535 Then value = 65535
            lsb = value And (255)
            msb = Int(value / 256)
            chk = key Xor lsb Xor msb


            COMM_Output(Chr(key))
            COMM_Output(Chr(lsb))
            COMM_Output(Chr(msb))
            COMM_Output(Chr(chk))

        End If
    End Sub


    'tambien aqui le actualizo la velocidad
    Public Function UpdateSpeed(ByVal speed_UU As Single) As Single
        Dim pwm As Long
        last_speed_UU = speed_UU
        ' This puts 1 into the global setting so the division below is never by zero.
        If vfd_maxspeed_ms = 0 Then vfd_maxspeed_ms = 1
        ' Converts the user speed to mm/s and scales it against vfd_maxspeed_ms up to MAX_PWM. For
        ' example, 200 mm/s with a top speed of 400 gives half of MAX_PWM. The result is kept at
        ' or below MAX_PWM.
        pwm = ToSystemUnits(speed_UU, UT.VEL) / vfd_maxspeed_ms * MAX_PWM
        If pwm > MAX_PWM Then pwm = MAX_PWM
        ' Small nonzero outputs are raised to min_PWM, while 0 stays 0 so the motor can still
        ' stop.
        If pwm > 1 And pwm < min_PWM Then pwm = min_PWM
        SendCommand(CMD_PWM, pwm)
        ' The return value is always 0. The speed that was set is kept in last_speed_UU.
        UpdateSpeed = 0

    End Function

    ''' <summary>
    ''' Gives the weighted brightness of a 24-bit color from its low, middle and high bytes,
    ''' weighted 0.15, 0.5 and 0.35. The result runs from 0 to 255; white gives 255, and &amp;HFF
    ''' gives 38.
    ''' </summary>
    Public Function Intensidad(ByVal color As Integer) As Integer
        Intensidad = (color And 255) * 0.15 + ((color And 65280) / 256) * 0.5 + ((color And 16711680) / 65536) * 0.35
    End Function

    ''' <summary>
    ''' Computes rpm/60 × stroke × π, the peak speed of a crank whose stroke is test_stroke. For
    ''' example, 100 rpm with a 50 mm stroke gives about 261.8 mm/s before unit conversion. A stroke
    ''' below 1 is raised to 1 in the global itself.
    ''' </summary>
    Public Function CalculaVelocidad(ByVal rpm As Single, ByVal angulo As Single) As Single
        'sentido horario 0-180

        If test_stroke < 1 Then test_stroke = 1
        CalculaVelocidad = ToUserUnits(rpm / 60 * (test_stroke * pi), UT.VEL)
    End Function

    ''' <summary>
    ''' Clears last_speed_UU and commands PWM 0. The same frame is sent twice.
    ''' </summary>
    Public Sub StopMachine()
        last_speed_UU = 0
        SendCommand(CMD_PWM, 0)
        SendCommand(CMD_PWM, 0)
    End Sub

    ''' <summary>
    ''' Channel 0 is position, which has no zero offset. Channel 1 is the load cell, which uses
    ''' loadcell_zero from the settings.
    ''' </summary>
    Public Sub SetDataScales()
        'pos and load cell
        COMM_Set_Scales(0, ch_scale(0), 0)
        COMM_Set_Scales(1, ch_scale(1), loadcell_zero)
    End Sub
    Public Sub InitUserLabels(ByVal labels() As String)
        user_s = labels
    End Sub

    ''' <summary>
    ''' A password as the settings keep it: "pbkdf2$salt$hash", a salted PBKDF2 hash in Base64.
    ''' </summary>
    Public Function HashPassword(ByVal password As String) As String
        ' A fresh 16-byte random salt is drawn for each call, so the same password stores
        ' differently each time.
        Dim salt(15) As Byte
        Using rng As New Security.Cryptography.RNGCryptoServiceProvider
            rng.GetBytes(salt)
        End Using
        ' Base64 never contains "$", so PasswordMatches can always split this back into exactly
        ' three parts.
        Return "pbkdf2$" & Convert.ToBase64String(salt) & "$" & PasswordKey(password, salt)
    End Function

    ''' <summary>
    ''' The PBKDF2 key of a password and its salt, in Base64, as HashPassword stores it.
    ''' </summary>
    Private Function PasswordKey(ByVal password As String, ByVal salt() As Byte) As String
        ' The 10000 iterations and the 32-byte length must match the ones used when the hash was
        ' stored. Changing either makes every stored hash fail to match.
        Using pbkdf2 As New Security.Cryptography.Rfc2898DeriveBytes(password, salt, 10000)
            Return Convert.ToBase64String(pbkdf2.GetBytes(32))
        End Using
    End Function

    ''' <summary>
    ''' Whether a typed password is the stored one; a password stored before hashing is compared
    ''' as it is.
    ''' </summary>
    Public Function PasswordMatches(ByVal password As String, ByVal stored As String) As Boolean
        Dim parts() As String = Split(stored, "$")
        ' A stored value that is not in the "pbkdf2$salt$hash" form is treated as a plain password
        ' and compared directly.
        If parts.Length <> 3 OrElse parts(0) <> "pbkdf2" Then Return password = stored
        ' Recomputes the key with the stored salt. A salt that is not valid Base64 throws a
        ' FormatException.
        Return PasswordKey(password, Convert.FromBase64String(parts(1))) = parts(2)
    End Function

    ''' <summary>
    ''' Turns a system-unit value into the unit picked by SetUnitConstants, and ToSystemUnits does
    ''' the reverse. For example, 10 kg in newtons is 98.
    ''' </summary>
    Public Function ToUserUnits(ByVal value As Single, ByVal unit_type As UT) As Single
        Dim r As Single
        Select Case unit_type
            Case UT.FORCE
                r = value * coef_force
            Case UT.POS, UT.VEL
                r = value * coef_speed
            Case UT.TEMP
                ' For example, 100 °C shown in Fahrenheit is 100 × 1.8 + 32 = 212.
                r = value * coef_temp + offset_temp
            Case UT.SLOPE
                'products and divisions are converted to the same product(or division) !!!!
                r = value * coef_force * coef_speed
        End Select

        ToUserUnits = r
    End Function

    Public Function ToSystemUnits(ByVal value As Single, ByVal unit_type As UT) As Single
        Dim r As Single
        Select Case unit_type
            Case UT.FORCE
                r = value / (coef_force)
            Case UT.POS, UT.VEL
                r = value / coef_speed
            Case UT.TEMP
                ' The offset is removed before dividing, so 212 °F returns to 100 °C.
                r = (value - offset_temp) / coef_temp
            Case UT.SLOPE
                'products and divisions are converted to the same product(or division) !!!!
                r = value / coef_force / coef_speed
        End Select
        ToSystemUnits = r
    End Function


    ''' <summary>
    ''' Reads the thermocouple channel, or the first infrared channel when IR_com(0) is set. Returns
    ''' the reading in user units with no decimals, or "---" at or above MAX_TC_VAL.
    ''' </summary>
    Public Function GetTempStr() As String
        Dim temp As Single
        temp = ch_value(CHTMP)
        'en 1000 lo maximo es 999
        If IR_com(0) > 0 Then
            temp = ExtComms.COMM_Get_CH_Value(COMMS_ENUM.COMM_IR0, 0)
        End If
        If temp < MAX_TC_VAL Then
            ' 0.5 is added in Celsius before Int floors the result. For example, 24.7 °C shows as
            ' "25".
            GetTempStr = Int(ToUserUnits(temp + 0.5, UT.TEMP))
        Else
            GetTempStr = "---"
        End If
    End Function

    ''' <summary>
    ''' Makes two attempts. An empty folder becomes C:\TMP\, which is created if needed; an error
    ''' from MkDir is ignored, as when the folder already exists. A ChDir failure shows the error
    ''' and clears dir, so the second pass falls back to C:\TMP\. If both fail, ruta ends up empty.
    ''' </summary>
    Public Sub ChangeDir(ByRef dir As String)
        Dim j As Short
        For j = 1 To 2
            If dir = "" Then
                dir = "C:\TMP\"
                On Error Resume Next
                MkDir(dir)
                On Error GoTo 0
            End If
            On Error Resume Next
            ChDir(dir)
            If Err.Number <> 0 Then
                MsgBox(Err.Description, MsgBoxStyle.Information)
                dir = ""
            Else
                Exit For
            End If
            On Error GoTo 0
        Next
        ' The main window title shows the version and the folder actually reached.
        ruta = dir
        frmMain.Text = "ShockAnalyzer. V" & version_software & "  " & dir
    End Sub

    ''' <summary>
    ''' Adds a grid column to frmMain, or only renames its header if it already exists, as when the
    ''' language changes. The width comes from the "columns" settings, which SaveConfig fills.
    ''' </summary>
    Public Sub AddColumn(ByVal nombre As String, ByVal texto As String, ByVal ancho As Integer, Optional ByVal left As Boolean = False, Optional ByVal noeditable As Boolean = False)
        With frmMain
            If .grd.Columns.Contains(nombre) Then
                .grd.Columns(nombre).HeaderText = texto
                Exit Sub
            End If

            .grd.Columns.Add(nombre, texto)
            With .grd.Columns(nombre)
                If noeditable Then
                    .ReadOnly = True
                    .CellTemplate.Style.BackColor = Color.LightGray
                End If
                If left Then
                    .CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                Else
                    .CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleRight

                End If
                ' The default width is ancho. SaveConfig writes 0 for hidden columns, so a stored
                ' width of 10 or less keeps the column hidden.
                Dim w As Integer = GetSetting(app_name, "columns", .Name, ancho)

                If w > 10 Then 'si lee uno erroneo lo pone a cero
                    .Width = w
                Else
                    .Visible = False
                End If
            End With
        End With
    End Sub

    ''' <summary>
    ''' IIf evaluates both arguments. When a and b are equal, b is returned, which is the same
    ''' value.
    ''' </summary>
    Public Function MIN_I(ByVal a As Integer, ByVal b As Integer) As Integer
        MIN_I = IIf(a < b, a, b)
    End Function
    ''' <summary>
    ''' Copies every stored setting into the globals and into frmMain's controls. Each setting has a
    ''' default for when its key is missing. Booleans are stored as numbers, and any nonzero value
    ''' reads as True.
    ''' </summary>
    Public Sub LoadConfig()

        Dim cargando As Boolean
        With frmMain
            cargando = .cargando
            ' The earlier flag is saved and then restored at the end. While it is set, handlers
            ' fired by the control assignments below find SaveConfig and SendCommand disabled.
            .cargando = True
            ruta = GetSetting(app_name, "main", "path", "")
            'dir del archivo actual
            test_Name = GetSetting(app_name, "main", "test_name", "TEST_001")
            If (test_Name) = "" Then test_Name = "TEST_001"

            vfd_maxspeed_ms = Val(GetSetting(app_name, "main", "vfd_maxspeed_ms", "400"))
            min_PWM = Val(GetSetting(app_name, "main", "min_pwm", "20"))
            thermocouple_offset = Val(GetSetting(app_name, "thermocouple", "offset", 0))
            tc_cold_level = Val(GetSetting(app_name, "thermocouple", "cold_level", 0))
            tc_warning_level = Val(GetSetting(app_name, "thermocouple", "warning_level", 0))
            tc_hazard_level = Val(GetSetting(app_name, "thermocouple", "hazard_level", 0))
            tc_filter = Val(GetSetting(app_name, "thermocouple", "tc_filter", 500))

            speed_for_warmup = Val(GetSetting(app_name, "thermocouple", "speed_for_warmup", 300))

            closed_loop = Not Val(GetSetting(app_name, "main", "closed_loop", "0")) = 0
            Kp = Val(GetSetting(app_name, "main", "kp", 1))
            Ki = Val(GetSetting(app_name, "main", "ki", 1))
            peak_max = Val(GetSetting(app_name, "main", "peak_max", 0))
            show_zero_point_PFV = Val(GetSetting(app_name, "main", "show_zero_point_PFV", 0))
            show_circles_PFV = Val(GetSetting(app_name, "main", "show_circles_PFV", 1))
            enable_change_dir = Val(GetSetting(app_name, "main", "enable_change_dir", 1))
            wait_stable_speed = Val(GetSetting(app_name, "main", "wait_stable_speed", 1))

            test_comment = GetSetting(app_name, "main", "comment", "")
            puerto = Val(GetSetting(app_name, "COMMS", "main_com", "2"))
            idioma = GetSetting(app_name, "main", "language", "english")
            unitsForce = Val(GetSetting(app_name, "main", "units_force", "1"))
            unitsVel = Val(GetSetting(app_name, "main", "units_vel", "1"))
            unitsTemp = Val(GetSetting(app_name, "main", "units_temp", "0"))

            ' Str(1) gives " 1". Val ignores the leading space.
            single_test = Val(GetSetting(app_name, "main", "single_test", Str(1)))
            autosave = Val(GetSetting(app_name, "main", "autosave", "1"))
            maxLengthTime = Val(GetSetting(app_name, "main", "maxlength", "50"))
            thickness = Val(GetSetting(app_name, "color", "thickness", "2"))
            MultiSpeedColour = Val(GetSetting(app_name, "color", "multispeed_color", "2"))

            .mnMultiColor.Checked = MultiSpeedColour

            logo = Val(GetSetting(app_name, "main", "logo", "1"))
            apaisado = Val(GetSetting(app_name, "main", "landscape", "1"))
            print_temperature = Val(GetSetting(app_name, "main", "print_temperature", "1"))
            tabla = Val(GetSetting(app_name, "main", "table", "0"))
            color_print = Val(GetSetting(app_name, "main", "color_print", "1"))
            report_type = Val(GetSetting(app_name, "main", "report_type", "1"))
            ' A value that matches no name leaves modo unchanged and no option checked.
            Dim optionx As String = GetSetting(app_name, "main", "optionx", "FP")
            If optionx = "FP" Then .optX_FP.Checked = True : modo = mode.FP
            If optionx = "FVP" Then .optX_FVP.Checked = True : modo = mode.FVP
            If optionx = "FV" Then .optX_FV.Checked = True : modo = mode.FV
            If optionx = "FPT" Then .optX_FPT.Checked = True : modo = mode.FPT
            If optionx = "FVT" Then .optX_FVT.Checked = True : modo = mode.FVT
            If optionx = "PFV" Then .optX_PFV.Checked = True : modo = mode.PFV
            .chkAverage.Checked = Not Val(GetSetting(app_name, "main", "average", 0)) = 0
            .chkWidth.Checked = Not Val(GetSetting(app_name, "main", "adjust", 0)) = 0
            .chkThermocouple.Checked = Not Val(GetSetting(app_name, "main", "show_temp", 0)) = 0
            .chkSpring.Checked = Not Val(GetSetting(app_name, "main", "spring", 0)) = 0
            comp_spring = Val(GetSetting(app_name, "main", "compensate", 0))
            .chkCompensate.Checked = comp_spring
            invert_cell = Val(GetSetting(app_name, "main", "invert_cell", "0"))
            .chkInvert.Checked = invert_cell
            .chkMulticolor.Checked = MultiSpeedColour


            dyno_name = GetSetting(app_name, "dyno", "dyno_name", "ShockAnalyzer-1")
            sensor_length = Val(GetSetting(app_name, "dyno", "sensor_length", "100"))
            pot_pos_max = Val(GetSetting(app_name, "dyno", "pos_pos_max", "100"))
            pot_pos_min = Val(GetSetting(app_name, "dyno", "pos_pos_min", "0"))

            pot_pos_mid = Val(GetSetting(app_name, "dyno", "pos_pos_mid", "50"))
            With frmData.DefInstance
            End With


            MaxSecT = Val(GetSetting(app_name, "scale", "MaxSecT", "10"))
            MaxSpeedT = Val(GetSetting(app_name, "scale", "MaxSpeedT", "10"))
            MaxForceTenT = Val(GetSetting(app_name, "scale", "MaxForceTenT", "10"))

            ch_max(0) = Val(GetSetting(app_name, "channels", "ch00_max", "500"))
            ch_scale(0) = Val(GetSetting(app_name, "channels", "ch00_scale", "1"))
            ch_decs(0) = Val(GetSetting(app_name, "channels", "ch00_decs", "1"))
            ch_max(1) = Val(GetSetting(app_name, "channels", "ch01_max", "500"))
            ch_scale(1) = Val(GetSetting(app_name, "channels", "ch01_scale", "0.01"))
            ch_decs(1) = Val(GetSetting(app_name, "channels", "ch01_decs", "1"))
            ' LoadConfig reads this, but SaveConfig does not write it.
            loadcell_zero = Val(GetSetting(app_name, "channels", "ch01_zero", "1"))

            ch_max(2) = Val(GetSetting(app_name, "channels", "ch02_max", "300"))
            ch_decs(2) = Val(GetSetting(app_name, "channels", "ch02_decs", "0"))


            thr_filter = Val(GetSetting(app_name, "main", "thr_filter", "7"))
            ' The cap keeps thr_filter within pos_filter, which has MAX_FILTER + 1 slots.
            If thr_filter > MAX_FILTER Then thr_filter = MAX_FILTER

            filter_size = Val(GetSetting(app_name, "main", "filter", "15"))
            load_cell_delay = Val(GetSetting(app_name, "main", "load_cell_delay", "7"))
            loop_peak_threshold = Val(GetSetting(app_name, "main", "loop_peak_threshold", "1"))
            latest_spring_offset = Val(GetSetting(app_name, "main", "spring_offset", "0"))
            latest_spring_slope = Val(GetSetting(app_name, "main", "spring_slope", "0"))
            Dim ss As String = GetSetting(app_name, "main", "spring_test_date", "")
            ' A missing or unreadable date is replaced with the current time.
            If IsDate(ss) Then
                spring_test_date = ss
            Else
                spring_test_date = Date.Now.ToString
            End If

            ' The default "" gives Val 0, so password checks, and the users button, stay off until
            ' they are enabled.
            passEnabled = Not Val(GetSetting(app_name, "admin", "password_enabled", "")) = 0
            .cmdUsers.Visible = passEnabled

            export_raw = Val(GetSetting(app_name, "main", "export_raw", 0))
            export_header = Val(GetSetting(app_name, "main", "export_header", 1))
            show_turn_marks = Val(GetSetting(app_name, "main", "show_turn_marks", 0))

            'carga los colores
            CargarColor()

            ' Restores the earlier flag instead of clearing it, so a call made while another load
            ' is running keeps that load's guard on.
            .cargando = cargando

        End With
    End Sub

    ''' <summary>
    ''' Writes the same keys that LoadConfig reads. It exits during loading so half-filled controls
    ''' are not saved.
    ''' </summary>
    Public Sub SaveConfig()
        Dim i As Short
        Dim c As DataGridViewColumn
        Dim s As String
        With frmMain

            If .cargando Then Exit Sub
            SaveSetting(app_name, "main", "path", ruta)
            SaveSetting(app_name, "main", "test_name", test_Name)

            ' Str always writes "." as the decimal point, and Val reads it back the same way
            ' whatever the locale.
            SaveSetting(app_name, "main", "min_pwm", Str(min_PWM))
            SaveSetting(app_name, "main", "vfd_maxspeed_ms", Str(vfd_maxspeed_ms))

            SaveSetting(app_name, "main", "closed_loop", IIf(closed_loop, "1", "0"))
            SaveSetting(app_name, "main", "kp", Str(Kp))
            SaveSetting(app_name, "main", "ki", Str(Ki))

            SaveSetting(app_name, "thermocouple", "offset", Str(thermocouple_offset))
            SaveSetting(app_name, "thermocouple", "tc_filter", Str(tc_filter))

            SaveSetting(app_name, "thermocouple", "cold_level", Str(tc_cold_level))
            SaveSetting(app_name, "thermocouple", "warning_level", Str(tc_warning_level))
            SaveSetting(app_name, "thermocouple", "hazard_level", Str(tc_hazard_level))


            SaveSetting(app_name, "thermocouple", "speed_for_warmup", Str(speed_for_warmup))

            SaveSetting(app_name, "main", "show_zero_point_PFV", Str(show_zero_point_PFV))
            SaveSetting(app_name, "main", "show_circles_PFV", Str(show_circles_PFV))

            SaveSetting(app_name, "main", "enable_change_dir", Str(enable_change_dir))
            SaveSetting(app_name, "main", "wait_stable_speed", Str(wait_stable_speed))


            SaveSetting(app_name, "main", "peak_max", Str(peak_max))


            SaveSetting(app_name, "main", "comment", test_comment)
            SaveSetting(app_name, "COMMS", "main_com", Str(puerto))

            SaveSetting(app_name, "main", "language", idioma)

            SaveSetting(app_name, "main", "units_force", Str(unitsForce))
            SaveSetting(app_name, "main", "units_vel", Str(unitsVel))
            SaveSetting(app_name, "main", "units_temp", Str(unitsTemp))
            SaveSetting(app_name, "main", "single_test", Str(single_test))
            SaveSetting(app_name, "main", "autosave", Str(autosave))
            SaveSetting(app_name, "main", "maxlength", Str(maxLengthTime))
            SaveSetting(app_name, "color", "thickness", Str(thickness))


            SaveSetting(app_name, "color", "multispeed_color", Str(MultiSpeedColour))

            SaveSetting(app_name, "main", "landscape", Str(apaisado))
            SaveSetting(app_name, "main", "print_temperature", Str(print_temperature))
            SaveSetting(app_name, "main", "table", Str(tabla))
            SaveSetting(app_name, "main", "color_print", Str(color_print))

            SaveSetting(app_name, "main", "report_type", Str(report_type))
            ' The last checked option button wins. If none is checked, "" is stored and nothing is
            ' selected on the next load.
            s = ""
            If .optX_FP.Checked Then s = "FP"
            If .optX_FVP.Checked Then s = "FVP"
            If .optX_FV.Checked Then s = "FV"
            If .optX_FPT.Checked Then s = "FPT"
            If .optX_FVT.Checked Then s = "FVT"
            If .optX_PFV.Checked Then s = "PFV"

            SaveSetting(app_name, "main", "optionx", s)
            SaveSetting(app_name, "main", "average", IIf(Average, 1, 0))
            SaveSetting(app_name, "main", "adjust", IIf(stretch, 1, 0))
            SaveSetting(app_name, "main", "show_temp", IIf(.chkThermocouple.Checked, 1, 0))
            SaveSetting(app_name, "main", "spring", IIf(.chkSpring.Checked, 1, 0))
            SaveSetting(app_name, "main", "compensate", IIf(.chkCompensate.Checked, 1, 0))
            SaveSetting(app_name, "main", "invert_cell", Str(invert_cell))

            SaveSetting(app_name, "dyno", "dyno_name", dyno_name)
            SaveSetting(app_name, "dyno", "sensor_length", Str(sensor_length))

            SaveSetting(app_name, "scale", "MaxSecT", Str(MaxSecT))
            SaveSetting(app_name, "scale", "MaxSpeedT", Str(MaxSpeedT))
            SaveSetting(app_name, "scale", "MaxForceTenT", Str(MaxForceTenT))

            ' The keys are built as "ch00" to "ch02", the names LoadConfig reads.
            For i = 0 To 2
                SaveSetting(app_name, "channels", "ch0" & i & "_max", Str(ch_max(i)))
                SaveSetting(app_name, "channels", "ch0" & i & "_scale", Str(ch_scale(i)))
                SaveSetting(app_name, "channels", "ch0" & i & "_decs", Str(ch_decs(i)))
            Next

            SaveSetting(app_name, "main", "thr_filter", Str(thr_filter))
            SaveSetting(app_name, "main", "filter", Str(filter_size))
            SaveSetting(app_name, "main", "load_cell_delay", Str(load_cell_delay))

            SaveSetting(app_name, "main", "loop_peak_threshold", Str(loop_peak_threshold))

            SaveSetting(app_name, "main", "spring_offset", Str(latest_spring_offset))
            SaveSetting(app_name, "main", "spring_slope", Str(latest_spring_slope))
            SaveSetting(app_name, "main", "spring_test_date", spring_test_date.ToString)


            ' A hidden column is stored as width 0, which AddColumn takes as hidden on the next
            ' start.
            For Each c In .grd.Columns
                SaveSetting(app_name, "columns", c.Name, IIf(c.Visible, c.Width, 0))
            Next

            ' These three are passed as numbers rather than through Str.
            SaveSetting(app_name, "main", "export_raw", export_raw)
            SaveSetting(app_name, "main", "export_header", export_header)
            SaveSetting(app_name, "main", "show_turn_marks", show_turn_marks)

        End With
    End Sub



End Module
