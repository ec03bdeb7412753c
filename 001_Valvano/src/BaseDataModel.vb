''' <summary>
''' Abstract base for the study data models: it adds descriptive project fields (studio, building
''' and client names and addresses, a description and a version number) on top of ElementoGenerico's
''' state tracking. Every setter follows the same pattern. It compares with the stored value and
''' acts only on a real change: it stores the value, calls SetModified so the inherited state moves
''' to Modified unless it is Added or Detached, then raises PropertyChanged through
''' NotifyPropertyChanged. Both constructors simply forward to ElementoGenerico, one of them passing
''' the owning parent element.
''' </summary>
Public MustInherit Class BaseDataModel
    Inherits ElementoGenerico

    'costrutori
    Sub New()
        MyBase.New()
    End Sub
    Sub New(ByVal parent As ElementoGenerico)
        MyBase.New(parent)
    End Sub

    'proprietà per gestire i dati dello studio
    Private _version As Integer = 1
    Public Overridable Property Version() As Integer
        Get
            Return _version
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value does nothing: no state change and no event, so reloading
            ' identical data into a model leaves its state as it was.
            If _version <> value Then
                _version = value
                SetModified()
                ' The string must match the property name exactly. NotifyPropertyChanged looks it
                ' up by reflection and, when no such property exists, only writes a Debug line and
                ' raises no event.
                NotifyPropertyChanged("Version")
            End If
        End Set
    End Property
    Private _nomeStudio As String = ""
    Public Overridable Property NomeStudio() As String
        Get
            Return _nomeStudio
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing as an empty string. So assigning Nothing while
            ' the field still holds its initial "" counts as no change, and the field keeps "".
            If _nomeStudio <> value Then
                _nomeStudio = value
                SetModified()
                NotifyPropertyChanged("NomeStudio")
            End If
        End Set
    End Property
    Private _indirizzoStudio As String = ""
    Public Overridable Property IndirizzoStudio() As String
        Get
            Return _indirizzoStudio
        End Get
        Set(ByVal Value As String)
            If _indirizzoStudio <> Value Then
                _indirizzoStudio = Value
                SetModified()
                NotifyPropertyChanged("IndirizzoStudio")
            End If
        End Set
    End Property

    Private mstrEdificio As String = ""
    Public Overridable Property NomeEdificio() As String
        Get
            Return mstrEdificio
        End Get
        Set(ByVal Value As String)
            If mstrEdificio <> Value Then
                mstrEdificio = Value
                SetModified()
                NotifyPropertyChanged("NomeEdificio")
            End If
        End Set
    End Property
    Private mstrEdifIndir As String = ""
    Public Overridable Property IndirizzoEdificio() As String
        Get
            Return mstrEdifIndir
        End Get
        Set(ByVal Value As String)
            If mstrEdifIndir <> Value Then
                mstrEdifIndir = Value
                SetModified()
                NotifyPropertyChanged("IndirizzoEdificio")
            End If
        End Set
    End Property
    Private mstrCommittente As String = ""
    Public Overridable Property NomeCommittente() As String
        Get
            Return mstrCommittente
        End Get
        Set(ByVal Value As String)
            If mstrCommittente <> Value Then
                mstrCommittente = Value
                SetModified()
                NotifyPropertyChanged("NomeCommittente")
            End If
        End Set
    End Property
    Private mstrCommitIndir As String = ""
    Public Overridable Property IndirizzoCommittente() As String
        Get
            Return mstrCommitIndir
        End Get
        Set(ByVal Value As String)
            If mstrCommitIndir <> Value Then
                mstrCommitIndir = Value
                SetModified()
                NotifyPropertyChanged("IndirizzoCommittente")
            End If
        End Set
    End Property
    Private mstrDescrizione As String = ""
    Public Overridable Property DescrizionePrj() As String
        Get
            Return mstrDescrizione
        End Get
        Set(ByVal Value As String)
            If mstrDescrizione <> Value Then
                mstrDescrizione = Value
                SetModified()
                NotifyPropertyChanged("DescrizionePrj")
            End If
        End Set
    End Property

End Class
