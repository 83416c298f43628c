' Stand-in for Optima's COM objects (CDNBase, CDNHeal, CDNRVAT, OP_KASBOLib): only the members the
' program calls. One store per process keeps what the sessions save; it starts with the contractor
' !NIEOKREŚLONY! and the payment form "przelew". Save prints each object it stores.
Namespace CDNBase
    Public Class Login
        Private Firma As String

        ''' <summary>
        ''' Operator, password and modules are ignored and only the company is kept, so any login
        ''' succeeds, unlike Optima, which rejects an unknown operator or a wrong password.
        ''' </summary>
        Public Sub Zaloguj(uzytkownik As String, haslo As String, firma As String, moduly As String)
            Me.Firma = firma
        End Sub

        Public Sub Wyloguj()
            Firma = Nothing
        End Sub

        Public Function CreateSession() As AdoSession
            If Firma Is Nothing Then Throw New InvalidOperationException("Nie zalogowano do Optimy.")
            Return New AdoSession
        End Function
    End Class

    Public Class AdoSession
        Friend Shared ReadOnly Magazyn As New Dictionary(Of String, List(Of Object)) From {
            {"CDN.Kontrahenci", New List(Of Object) From {New CDNHeal.KontrahentClass With {.Akronim = "!NIEOKREŚLONY!"}}},
            {"CDN.FormyPlatnosci", New List(Of Object) From {New OP_KASBOLib.FormaPlatnosci With {.Nazwa = "przelew"}}},
            {"CDN.RejestryVat", New List(Of Object)}}
        Friend ReadOnly Nowe As New List(Of KeyValuePair(Of String, Object))

        Public Function CreateObject(nazwa As String) As Kolekcja
            Return New Kolekcja(Me, nazwa)
        End Function

        Public Sub Save()
            SyncLock Magazyn
                For Each nowy In Nowe
                    Magazyn(nowy.Key).Add(nowy.Value)
                    Console.WriteLine(nowy.Key & " " & Magazyn(nowy.Key).Count & ": " & Opis(nowy.Value))
                Next
            End SyncLock
            Nowe.Clear()
        End Sub

        Private Shared Function Opis(o As Object) As String
            If o Is Nothing OrElse TypeOf o Is String OrElse o.GetType.IsValueType Then Return CStr(o)
            If TypeOf o Is IEnumerable Then Return "[" & String.Join("; ", From e In CType(o, IEnumerable).Cast(Of Object) Select Opis(e)) & "]"
            Return "{" & String.Join(", ", From p In o.GetType.GetFields Select p.Name & "=" & Opis(p.GetValue(o))) & "}"
        End Function
    End Class

    ' A collection such as "CDN.Kontrahenci": AddNew adds to the session, Item("Pole='wartość'") finds
    ' a stored object by Knt_Kod (Akronim) or FPl_Nazwa (Nazwa); the value is an SQL string, '' in it
    ' stands for one quote.
    Public Class Kolekcja
        Private ReadOnly Sesja As AdoSession, Nazwa As String

        Friend Sub New(sesja As AdoSession, nazwa As String)
            Me.Sesja = sesja : Me.Nazwa = nazwa
        End Sub

        Public Function AddNew() As Object
            AddNew = If(Nazwa = "CDN.Kontrahenci", New CDNHeal.KontrahentClass, If(Nazwa = "CDN.RejestryVat", New CDNRVAT.VATClass, CObj(New OP_KASBOLib.FormaPlatnosci)))
            Sesja.Nowe.Add(New KeyValuePair(Of String, Object)(Nazwa, AddNew))
        End Function

        Public Function Item(filtr As String) As Object
            Dim dopasowanie = Text.RegularExpressions.Regex.Match(filtr, "^\w+='((?:[^']|'')*)'$")
            If Not dopasowanie.Success Then Throw New ArgumentException("Błędny filtr: " & filtr)
            Dim wartosc = dopasowanie.Groups(1).Value.Replace("''", "'")
            SyncLock AdoSession.Magazyn
                For Each o In AdoSession.Magazyn(Nazwa)
                    If If(filtr.StartsWith("Knt_Kod="), o.Akronim, o.Nazwa) = wartosc Then Return o
                Next
            End SyncLock
            Throw New KeyNotFoundException("Nie znaleziono w " & Nazwa & ": " & filtr)
        End Function
    End Class
End Namespace

Namespace CDNHeal
    Public Class Kontrahent
        Public Akronim, NipE, Nazwa1, Nazwa2, Nazwa3 As String
        Public Finalny As Integer
        Public ReadOnly Adres As New Adres
        Public ReadOnly NumerNIP As New INumerNIP
    End Class

    Public Class KontrahentClass
        Inherits Kontrahent
    End Class

    Public Class Adres
        Public Ulica, KodPocztowyZKreska, Miasto, Poczta As String
    End Class

    Public Class INumerNIP
        ' 0 when the check digit is wrong: the first nine digits weighted 6,5,7,2,3,4,5,6,7, sum mod 11.
        Public Function SprawdzNIP(prefiks As String, nip As String) As Integer
            If Not Text.RegularExpressions.Regex.IsMatch(nip, "^\d{10}$") Then Return 0
            Dim wagi = {6, 5, 7, 2, 3, 4, 5, 6, 7}
            Return If(Enumerable.Range(0, 9).Sum(Function(i) wagi(i) * Val(nip(i))) Mod 11 = Val(nip(9)), 1, 0)
        End Function
    End Class
End Namespace

Namespace CDNRVAT
    Public Class VATClass
        Public Podmiot As CDNHeal.Kontrahent
        Public Nazwa1, Nazwa2, Dokument, Rejestr As String
        Public Typ As Integer
        Public DataZap, DataOpe, DataWys As Date
        Public FormaPlatnosci As OP_KASBOLib.FormaPlatnosci
        Public ReadOnly Elementy As New Elementy

        ' "" or the numbers of the saved entries of the same register and document.
        Public Function SprawdzDuplikatVATEx(tryb As Integer) As String
            SyncLock CDNBase.AdoSession.Magazyn
                Dim zapisy = CDNBase.AdoSession.Magazyn("CDN.RejestryVat")
                Return String.Join(", ", From i In Enumerable.Range(0, zapisy.Count)
                                         Where zapisy(i).Rejestr = Rejestr AndAlso zapisy(i).Dokument = Dokument Select CStr(i + 1))
            End SyncLock
        End Function
    End Class

    Public Class Elementy
        Inherits List(Of VATElement)

        Public Function AddNew() As VATElement
            AddNew = New VATElement
            Add(AddNew)
        End Function
    End Class

    Public Class VATElement
        Public Stawka, Netto, VAT As Decimal
        Public Flaga, Odliczenia, RodzajZakupu As Integer
    End Class
End Namespace

Namespace OP_KASBOLib
    Public Class FormaPlatnosci
        Public Nazwa As String
    End Class
End Namespace
