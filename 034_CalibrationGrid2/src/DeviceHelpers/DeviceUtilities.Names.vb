' Publishes the profile name held in user_name under many read-only property names. Every getter
' returns the field unchanged, so one assignment to user_name changes all of them at once, and
' none can be set on its own.
Option Strict On
Option Explicit On

Namespace DeviceHelpers
Partial Module DeviceUtilities

    ''' <summary>
    ''' The profile (user) the editor runs for, without its .USR folder suffix: the settings element under which the
    ''' editor keeps its per-profile settings (Carica_SingoloSettaggio/Salva_Settaggi) and the name of the profile
    ''' folder. Set at start-up from the registry's UserName (CalibrationHelpers); the code reads it under the names
    ''' below.
    ''' </summary>
    Public user_name As String = "DEFAULT"

    ''' <summary>
    ''' Reads the field on each call rather than caching it, so a value read before start-up sets
    ''' the profile is "DEFAULT".
    ''' </summary>
    Public ReadOnly Property PModel As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property CurrentDeviceName As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property CurrentDeviceId As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property CurrentUserName As String
        Get
            Return user_name
        End Get
    End Property
    ''' <summary>
    ''' Always equals CurrentUserName, since both return user_name.
    ''' </summary>
    Public ReadOnly Property STRINGH_TIPO_RIC As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property CurrentProfile As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property StationName As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property DeviceSection As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property DeviceEditorElement As String
        Get
            Return user_name
        End Get
    End Property
    ''' <summary>
    ''' No file extension is appended here; the result is only the profile name.
    ''' </summary>
    Public ReadOnly Property SettingsFileName As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property SettingsSection As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property ChartBaseFile As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property DeviceSettingsKey As String
        Get
            Return user_name
        End Get
    End Property
    ''' <summary>
    ''' Gives the bare profile name with no folder or extension joined, so code that needs a full
    ''' path must build it.
    ''' </summary>
    Public ReadOnly Property SettingsFilePath As String
        Get
            Return user_name
        End Get
    End Property
    ''' <summary>
    ''' The profile text is returned as is; no GUID parsing or formatting happens here.
    ''' </summary>
    Public ReadOnly Property CalibrGuidStr As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property oCurrentDevice As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property VersionPath As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property NewWorkspace As String
        Get
            Return user_name
        End Get
    End Property
    ''' <summary>
    ''' PrinterSetupForm passes this value to Salva_Settaggi, so the printer file choices are stored
    ''' under the current profile's settings element.
    ''' </summary>
    Public ReadOnly Property DeviceCode As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property CurrentDeviceKey As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property TSK_EDITOR As String
        Get
            Return user_name
        End Get
    End Property
    Public ReadOnly Property SettingsProfile As String
        Get
            Return user_name
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing only if some code assigns Nothing to user_name, since the initializer gives
    ''' "DEFAULT".
    ''' </summary>
    Public ReadOnly Property DefaultLine As String
        Get
            Return user_name
        End Get
    End Property

End Module
End Namespace
