Imports System.IO
Imports System.Runtime.InteropServices

Namespace SendFileTo

    ''' <summary>
    ''' Wysyłanie plików pocztą przez Simple MAPI (MAPI32.DLL, funkcja MAPISendMail) domyślnego
    ''' klienta poczty. Odbiorców i załączniki zbiera się przed wysyłką, a SendMailPopup otwiera
    ''' okno nowej wiadomości klienta poczty.
    ''' </summary>
    ''' <remarks>
    ''' Struktury odpowiadają układowi Simple MAPI: ULONG ma 32 bity, wskaźniki i uchwyty mają
    ''' rozmiar wskaźnika (IntPtr), pola są wyrównane naturalnie (LayoutKind.Sequential).
    ''' </remarks>
    Public Class MAPI

#Region "Deklaracje MAPI"

        Private Const MAPI_LOGON_UI As Integer = &H1
        Private Const MAPI_DIALOG As Integer = &H8

        Private Const MAPI_TO As Integer = 1

        Private Const SUCCESS_SUCCESS As Integer = 0
        Private Const MAPI_E_FAILURE As Integer = 2

        ''' <summary>nPosition = -1 (0xFFFFFFFF): klient sam ustala miejsce załącznika</summary>
        Private Const MAPI_POZYCJA_DOWOLNA As Integer = -1

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
        Private Structure MapiMessage
            Public ulReserved As Integer
            Public lpszSubject As String
            Public lpszNoteText As String
            Public lpszMessageType As String
            Public lpszDateReceived As String
            Public lpszConversationID As String
            Public flFlags As Integer
            Public lpOriginator As IntPtr
            Public nRecipCount As Integer
            Public lpRecips As IntPtr
            Public nFileCount As Integer
            Public lpFiles As IntPtr
        End Structure

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
        Private Structure MapiRecipDesc
            Public ulReserved As Integer
            Public ulRecipClass As Integer
            Public lpszName As String
            Public lpszAddress As String
            Public ulEIDSize As Integer
            Public lpEntryID As IntPtr
        End Structure

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
        Private Structure MapiFileDesc
            Public ulReserved As Integer
            Public flFlags As Integer
            Public nPosition As Integer
            Public lpszPathName As String
            Public lpszFileName As String
            Public lpFileType As IntPtr
        End Structure

        <DllImport("MAPI32.DLL", CharSet:=CharSet.Ansi)>
        Private Shared Function MAPISendMail(ByVal lhSession As IntPtr, ByVal ulUIParam As IntPtr, ByRef lpMessage As MapiMessage, ByVal flFlags As Integer, ByVal ulReserved As Integer) As Integer
        End Function

#End Region

        ''' <summary>Odbiorcy wiadomości (adresy e-mail)</summary>
        Private ReadOnly ListaOdbiorcow As New List(Of String)
        ''' <summary>Pełne ścieżki plików załączników</summary>
        Private ReadOnly ListaZalacznikow As New List(Of String)

        ''' <summary>
        ''' Dodaje odbiorcę (pole Do:) wiadomości.
        ''' </summary>
        ''' <param name="email">adres e-mail odbiorcy</param>
        Public Sub AddRecipientTo(ByVal email As String)
            If String.IsNullOrEmpty(email) OrElse email.Trim.Length = 0 Then Exit Sub
            ListaOdbiorcow.Add(email.Trim)
        End Sub

        ''' <summary>
        ''' Dodaje plik jako załącznik wiadomości.
        ''' </summary>
        ''' <param name="strAttachmentFileName">pełna ścieżka pliku</param>
        Public Sub AddAttachment(ByVal strAttachmentFileName As String)
            ListaZalacznikow.Add(strAttachmentFileName)
        End Sub

        ''' <summary>
        ''' Otwiera okno nowej wiadomości klienta poczty z zebranymi odbiorcami i załącznikami.
        ''' </summary>
        ''' <param name="strSubject">temat</param>
        ''' <param name="strBody">treść</param>
        ''' <returns>wynik MAPISendMail: 0 (SUCCESS_SUCCESS) gdy wiadomość przekazano, inaczej kod błędu MAPI (np. 1 - anulowane przez użytkownika)</returns>
        Public Function SendMailPopup(ByVal strSubject As String, ByVal strBody As String) As Integer
            Return WyslijWiadomosc(strSubject, strBody, MAPI_LOGON_UI Or MAPI_DIALOG)
        End Function

        ''' <summary>
        ''' Buduje strukturę MapiMessage z tablicami odbiorców i załączników w pamięci
        ''' niezarządzanej, wywołuje MAPISendMail i zwalnia pamięć.
        ''' </summary>
        Private Function WyslijWiadomosc(ByVal strSubject As String, ByVal strBody As String, ByVal flagi As Integer) As Integer
            Dim msg As New MapiMessage
            Dim wynik As Integer

            msg.lpszSubject = strSubject
            msg.lpszNoteText = strBody
            msg.nRecipCount = ListaOdbiorcow.Count
            msg.lpRecips = TablicaOdbiorcow()
            msg.nFileCount = ListaZalacznikow.Count
            msg.lpFiles = TablicaZalacznikow()
            Try
                wynik = MAPISendMail(IntPtr.Zero, IntPtr.Zero, msg, flagi, 0)
            Catch ex As DllNotFoundException
                blad("Nie znaleziono klienta poczty (MAPI32.DLL). Wiadomość nie została wysłana.", ex, Nothing, Nothing)
                wynik = MAPI_E_FAILURE
            Catch ex As EntryPointNotFoundException
                blad("Klient poczty nie obsługuje funkcji MAPISendMail. Wiadomość nie została wysłana.", ex, Nothing, Nothing)
                wynik = MAPI_E_FAILURE
            Finally
                ZwolnijTablice(msg.lpRecips, GetType(MapiRecipDesc), ListaOdbiorcow.Count)
                ZwolnijTablice(msg.lpFiles, GetType(MapiFileDesc), ListaZalacznikow.Count)
            End Try
            Return wynik
        End Function

        Private Function TablicaOdbiorcow() As IntPtr
            If ListaOdbiorcow.Count = 0 Then Return IntPtr.Zero
            Dim rozmiar As Integer = Marshal.SizeOf(GetType(MapiRecipDesc))
            Dim tablica As IntPtr = Marshal.AllocHGlobal(rozmiar * ListaOdbiorcow.Count)
            For i As Integer = 0 To ListaOdbiorcow.Count - 1
                Dim odb As New MapiRecipDesc
                odb.ulRecipClass = MAPI_TO
                odb.lpszName = ListaOdbiorcow(i)
                odb.lpszAddress = "SMTP:" & ListaOdbiorcow(i)
                Marshal.StructureToPtr(odb, IntPtr.Add(tablica, i * rozmiar), False)
            Next
            Return tablica
        End Function

        Private Function TablicaZalacznikow() As IntPtr
            If ListaZalacznikow.Count = 0 Then Return IntPtr.Zero
            Dim rozmiar As Integer = Marshal.SizeOf(GetType(MapiFileDesc))
            Dim tablica As IntPtr = Marshal.AllocHGlobal(rozmiar * ListaZalacznikow.Count)
            For i As Integer = 0 To ListaZalacznikow.Count - 1
                Dim plik As New MapiFileDesc
                plik.nPosition = MAPI_POZYCJA_DOWOLNA
                plik.lpszPathName = ListaZalacznikow(i)
                plik.lpszFileName = Path.GetFileName(ListaZalacznikow(i))
                Marshal.StructureToPtr(plik, IntPtr.Add(tablica, i * rozmiar), False)
            Next
            Return tablica
        End Function

        ''' <summary>
        ''' Zwalnia napisy w elementach tablicy (DestroyStructure) i samą tablicę.
        ''' </summary>
        Private Shared Sub ZwolnijTablice(ByVal tablica As IntPtr, ByVal typ As Type, ByVal ile As Integer)
            If tablica = IntPtr.Zero Then Exit Sub
            Dim rozmiar As Integer = Marshal.SizeOf(typ)
            For i As Integer = 0 To ile - 1
                Marshal.DestroyStructure(IntPtr.Add(tablica, i * rozmiar), typ)
            Next
            Marshal.FreeHGlobal(tablica)
        End Sub

    End Class

End Namespace
