' Holds immutable entries for selection lists: a Single value with a description, an abstract
' entry with an integer code, sigla and description, and a generic entry whose value has any type
' T. Each class takes its data once in the constructor and exposes it only through read-only
' properties, so entries have no shared state and cannot change after they are created. The
' generic class adds a shared lookup that searches a list of entries for a value and returns that
' entry's description.
Namespace ComboLib

    Public Module modComboLib

        ''' <summary>
        ''' Classe base per la gestione di liste a selezione (COMBO)
        ''' </summary>
        Public Class ComboEditBase

            'valore
            Dim msngValue As Single

            'descrizione
            Dim mstrDescr As String

            ''' <summary>
            ''' Both arguments are stored exactly as given, with no validation, so a Nothing
            ''' description comes back unchanged from Descr.
            ''' </summary>
            Public Sub New(ByVal vsngValue As Single, ByVal vstrDescr As String)
                msngValue = vsngValue
                mstrDescr = vstrDescr
            End Sub


#Region "Properties"

            Public ReadOnly Property Value() As Single
                Get
                    Return msngValue
                End Get
            End Property

            Public ReadOnly Property Descr() As String
                Get
                    Return mstrDescr
                End Get
            End Property

#End Region

        End Class

        ''' <summary>
        ''' Classe base per la gestione di liste da selezionare (COMBO)
        ''' </summary>
        Public MustInherit Class ComboListBase

            'codice
            Dim mintCodice As Integer

            'sigla
            Dim mstrSigla As String

            'descrizione
            Dim mstrDescr As String

            ''' <summary>
            ''' The class is MustInherit, so only derived classes can be created; the code passed in
            ''' is readable only through the protected Index property, while Sigla and Descr are
            ''' public.
            ''' </summary>
            Public Sub New(ByVal vintIndex As Integer, _
                           ByVal vstrSigla As String, _
                           ByVal vstrDescr As String)

                mintCodice = vintIndex
                mstrSigla = vstrSigla
                mstrDescr = vstrDescr

            End Sub

#Region "Properties"

            Protected ReadOnly Property Index() As Integer
                Get
                    Return mintCodice
                End Get
            End Property

            Public ReadOnly Property Sigla() As String
                Get
                    Return mstrSigla
                End Get
            End Property

            Public ReadOnly Property Descr() As String
                Get
                    Return mstrDescr
                End Get
            End Property

#End Region

        End Class

        ''' <summary>
        ''' Classe base per la gestione di liste da selezionare parametrizzabile (COMBO)
        ''' </summary>
        Public Class ComboTemplateListBase(Of T)

            'valore
            Dim mobjValore As T

            'sigla
            Dim mstrSigla As String

            'descrizione
            Dim mstrDescr As String

            ''' <summary>
            ''' The value, sigla and description are stored without checks, so Nothing for any of
            ''' them is kept and returned later.
            ''' </summary>
            Public Sub New(ByVal vobjValore As T, _
                           ByVal vstrSigla As String, _
                           ByVal vstrDescr As String)

                mobjValore = vobjValore
                mstrSigla = vstrSigla
                mstrDescr = vstrDescr

            End Sub

#Region "Properties"

            Public ReadOnly Property Valore() As T
                Get
                    Return mobjValore
                End Get
            End Property

            Public ReadOnly Property Sigla() As String
                Get
                    Return mstrSigla
                End Get
            End Property

            Public ReadOnly Property Descr() As String
                Get
                    Return mstrDescr
                End Get
            End Property

#End Region

            Public Shared Function DescrOf(vobjVal As T, ByVal vlstCbo As List(Of ComboTemplateListBase(Of T))) As String

                '---------------------------------------------
                'restituisce il testo relatico ad un valore 
                '---------------------------------------------

                Dim objL As ComboTemplateListBase(Of T) = Nothing

                ' A linear scan compares each entry's Valore with the requested value using
                ' Equals; FirstOrDefault keeps the first match, so later entries with the same
                ' value are ignored.
                objL = (From x As ComboTemplateListBase(Of T) In vlstCbo Where x.Valore.Equals(vobjVal)).FirstOrDefault

                If Not objL Is Nothing Then

                    Return objL.Descr

                Else

                    ' When nothing matches, including when the list is empty, a single space is
                    ' returned rather than an empty string; for example, a list holding values 1
                    ' and 2 that is searched for 3 returns " ".
                    Return " "

                End If

            End Function

        End Class

    End Module

End Namespace
