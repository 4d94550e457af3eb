Imports System.Xml.Serialization
Imports Wspolne_RALSAZA

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents lk_CechaKh As System.Windows.Forms.LinkLabel

    ''' <summary>
    ''' All field initializers, including LicInfo, NowaWersja and the combo menu objects, have run
    ''' by the time InitializeComponent creates the designer controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on an explicit Dispose (disposing = True), not
            ' from the finalizer. The Finally makes sure the base form is disposed even if
            ' components.Dispose throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "OPIS PROGRAMU"
    Public MinWersjaUprawenien As Integer = 160
    ''' <summary>
    ''' Instance field initializers run in declaration order, so MinWersjaUprawenien must stay above
    ''' this line; moved below it, the constructor would receive 0 instead of 160. ProgramNumer is
    ''' Shared, so it already holds 47 before any instance field is initialized.
    ''' </summary>
    Public LicInfo As New RALSAZALicense(ProgramNumer, MinWersjaUprawenien, Nothing, Nothing, -1)

    Public NowaWersja As New UpdateProgramVersion("", "", -1)

    Friend ecodver As Integer = 1

#Region "Definicje licencji"
    Friend Const reg_proj As String = "Eksport Dokumentów Sprzedaży dla Subiekta GT"
    Friend Const Reg_Proj_XML As String = "MelreDex"
    ''' <summary>
    ''' Integer form of the version text in Reg_Proj_Wersja, for example 1.61 gives 161. Change both
    ''' together.
    ''' </summary>
    Public Const Reg_Proj_Wersja_Int As Integer = 161
    Public Const Reg_Proj_Update_Url As String = "https://www.updates.example/dane/AktualneWersje/MelreDex.xml"
    Friend Shared okNip As String = "111-11-11-111" ' NIP na którym zakladamy licencję
    Friend Shared licNazwa As String = "Wersja Licencjonowana" '   Nazwa podmiotu na którą jest licencja
    Friend dane_firmy As String
    Friend Shared Reg_Proj_Wersja As String = "1.61 z dnia 26.04.2022" ' wgranie ostatnich 6 pól (przewoźnik, numer_wewnętrzny, flaga zapis w obcym kraju, osobista realizacja, adres dostawy (ilosc wierszy) 
#End Region


    ''' <summary>Oznaczenie numeru programu </summary>
    ''' <remarks>
    ''' 1	Windykacja
    ''' 2	Eksport/Import Subiekt GT
    ''' 3	Kasa Priva
    ''' 4	Eksport/Import Nexo Pro
    ''' 5   Badania
    ''' 6 Widget ostateczna Cena
    ''' 7 Ogłaszanie
    ''' 8 Faktury przyjęte
    ''' 9 Zlecenia serwisowe
    ''' 10 Wypełnianie umowy
    ''' 11 Rozliczanie kosztów 
    ''' 12 Zapytania i uwagi z Internetu
    ''' 13 Eksport GT do EDI
    ''' 14 Wydruk wg okreslonego formatu
    ''' 15 Korekta dokumentów sprzedazy
    ''' 16 Dokumenty KH Zadania
    ''' 17 Kasa/bank, Worki Opłaty urzędowe P, D
    ''' 19 Kalendarz RALSAZA+
    ''' 20 Bufor dokumentow SubiektGT
    ''' 21 Windykacja FK
    ''' 22 Nowe konta w kontrahentach
    ''' 23 Konwersja walut wg kursu SubiektGT
    ''' 25 Kompensowanie dokumentow w FK
    ''' 26 Eksport ZUS LP-1 LP-2 z danych KH
    ''' 27 Link do innego dokumentu
    ''' 29 Symulacja jednego dokumenu
    ''' <b>47 Eksport DokSprz GT</b>
    ''' 48 Prognozy sprzedazy
    ''' 49 Dziennik zgloszen serwisowych
    ''' 50 Ksiazka Telefoniczna
    ''' 51 Kopiowanie i wystawianie dokumentów distansu
    ''' 52 Export do pliku XML pliki kontrahenta
    ''' 53 Import pliku XML ZSS i inne
    ''' 54 Nazwa pliku w archiwum Subiekt GT
    ''' 55 Eksport WEB
    ''' 56 Polacz dokumenty
    ''' 57 Gielda
    ''' 58 Kasacja Sklepów
    ''' 59 Ewidencja wyposażenia
    ''' 60 Rejestracja wejscia do biura
    ''' 35 Badania listy
    ''' 41 wbudowany Kalkulator Wartości
    ''' 63 Prognozowane Braki Subiekt GT
    ''' 65 Prezentacja KH WWW
    ''' 61 interface Rejestracji SMS i zapytan
    ''' 62 Sledzenie zdarzen
    ''' 64 Pozyskiwanie
    ''' 66 Wypelnianie umow na produkowanie/wizytowki, logotypy etc
    ''' 71 Ewidencja rozmow prywatnych
    ''' </remarks>
    Friend Shared ProgramNumer As Byte = 47

#Region "Zmienne tymczasowe"
    ''' <summary>Obiekt do połączenia z bazą danych</summary>
    Friend Shared Myconn As New StructBazaSQL_NonCOM
    ''' <summary>
    ''' These tables are Shared, so every Form1 instance reads and refills the same DataTable
    ''' objects. Each one is created with the type, so it is never Nothing, only empty until filled.
    ''' </summary>
    Friend Shared DtMagazyn As New DataTable 'DataTable magazynów z SubiektGT
    Friend Shared DtPozycje As New DataTable 'DataTable z pozycjami dokumentu 
    Friend Shared DtVat As New DataTable 'DataTable ze stawkami Vat
    Friend Shared DtPodmiot As New DataTable 'DataTable z Kontrahetami
    Friend Shared DtDok As New DataTable 'DataTable z dokumentami
    Friend Shared DtFlagi As New DataTable 'DataTable z flagami 
    Friend Shared DtKat As New DataTable 'DataTable z kategoriami
    Friend Shared DTFlagiFS As New DataTable 'DataTable z flagami z FS
    Friend Shared DTBanki As New DataTable 'DataTable z bankami subiekta GT
    Friend Shared DTCecha As New DataTable 'DataTable z cechami Subiekta GT
#End Region
    ''' <summary>Zmienna oznacza że program nie ma licencji tylko demo</summary>
    Friend Shared demo As Boolean = False
    ''' <summary>stała zawiera date konca wersji próbnej</summary>
    Friend Shared DemoData As Date = CDate("2014/07/31")
    ''' <summary>Numer licencj programu 0 - na każdego, 255 wersja demonstracyjna</summary>
    Friend Shared Licencja_Numer As Integer = 0 '255 = demo
    ''' <summary>Stała zawierająca wersję uprawnień programu - używana tylko do autoryzacji</summary>
    Friend Shared WersjaUprawenien As Integer = 130
    ''' <summary>Ustawienie zezwolenia na wstawianie serwisu</summary>
    Friend Shared SerwisInsert As Boolean = False
    ''' <summary>Ustawienie hasła serwisu pobranego z urzędu patenowego</summary>
    Friend Shared Haslo_Serwis As String
    ''' <summary>Ustawienie daty ważności hasła serwisu pobranego z urzędu patenowego</summary>
    Friend Shared Data_Waznosci_Hasla As Date
    ''' <summary>Ustawienie loginu zalogowanego serwisu</summary>
    Friend Shared Login_Serwis As String = ""
    ''' <summary>Przechowanie hasła master serwisu</summary>
    Friend Shared Master_Haslo_Serwis As String

    ''' <summary>Liczba stanowisk pobranych z danncyh KH GT</summary>
    Friend Shared Liczba_Stanowisk As Integer = 0

#End Region

#Region "Zmienne globalne"
    ''' <summary>Zmienna określana na początku, czy mamy wersje do pisania, czy niedo</summary>
    Friend Shared WersjaDoPisania As Boolean = False
    ''' <summary>
    ''' These visibility switches are Shared, so one change applies to every Form1 instance.
    ''' </summary>
    Friend Shared DokUwagiWidoczne As Boolean = True
    Friend Shared DokKategoriaWidoczne As Boolean = True
    Friend Shared DokStatusWidoczne As Boolean = True
    Friend Shared DokFlagiWidoczne As Boolean = True
    Friend Shared DokNrOrygWidoczne As Boolean = False

    ''' <summary>Stała dla Registry - Nazwa wybranego katalogu</summary>
    Friend Shared LRegNameOkres As String = "FSExpWybrOkr"
    ''' <summary>
    ''' This is the registry name for the chosen directory. Renaming it loses the directory users
    ''' saved earlier.
    ''' </summary>
    Friend Shared LRegNameDir As String = "FSExpDir"
    ''' <summary>Konfiguracja programowa</summary>
    Friend Shared konf As Konfiguracja_RALSAZA

#Region "Pola wlasne"

    ''' <summary>
    ''' The lists of own fields are Shared and start empty. Anything added to them stays for every
    ''' form instance for as long as the program runs.
    ''' </summary>
    Friend Shared LsPolaKEdiXML As New List(Of PolaWlasne)

    Friend Shared LSPolaKInterMarche As New List(Of PolaWlasne)

    Friend Shared LsPolaTKamsoftBLOZ As New List(Of PolaWlasne)

    Friend Shared LsPolaTKamsoftKSZSA As New List(Of PolaWlasne)

    Friend Shared LSPolaKEmail As New List(Of PolaWlasne)

    Friend Shared LSPolaKhKamsoft As New List(Of PolaWlasne)

    Friend Shared LSPolaKhINGFaktoring As New List(Of PolaWlasne)

#End Region

#Region "Wartość wielkości kontrolek"
    ''' <summary>
    ''' These selector objects are created in field initializers, so they already exist when
    ''' InitializeComponent runs and whenever the form's own code first touches them.
    ''' </summary>
    Friend CmbM_Okres As New GT_WyborDaty
    Friend CmbM_Mag As New GT_WyborMagazynu
    Friend cmbM_Kat As New ComboMenuBox
    Friend cmbM_Flaga As New ComboMenuBox
    Friend cmbM_Eksport As New ComboMenuBox
    Friend cmbM_GrupaKh As New ComboMenuBox
    Friend cmbM_CechaKh As New ComboMenuBox

    Friend opc_TypDok As New Wybor_Opcji


    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so Length and For Each work before any
    ''' document type is chosen.
    ''' </summary>
    Friend TypDok() As Integer = {}
    ''' <summary>
    ''' The list starts empty, and selected documents are collected into it.
    ''' </summary>
    Friend ZaznaczoneDok As New List(Of StrDokResult)
    ''' <summary>Oznaczenie aktualnego stanu query dla firebird</summary>
    Friend sqlDok As String = ""
    Friend sqlDokOrder As String = ""
    Friend sqlIdGrupyFlag As String = ""
    Friend cmbM_RodzjaEksp As New ComboMenuBox

    Friend PrgInit As Boolean = False

    ''' <summary>
    ''' This is Shared while cmbM_RodzjaEksp is per instance. Every form works from the same list of
    ''' export kinds.
    ''' </summary>
    Friend Shared RodzajEksportow As New List(Of Wspolne_RALSAZA.PolaWlasne)

#End Region


    ''' <summary>Obrazki flag</summary>
    Friend FlagaImage(100) As System.Drawing.Bitmap 'Wartości Flag
    ''' <summary>
    ''' This gives 11 slots, indices 0 to 10.
    ''' </summary>
    Friend dokStatusImage(10) As System.Drawing.Bitmap  'wartości statusu
    ''' <summary>
    ''' This gives 25 slots, indices 0 to 24.
    ''' </summary>
    Friend dokTypImage(24) As System.Drawing.Bitmap ' typ dok

    Friend LsDokTypWybr As New List(Of StrDokTyp)
    ''' <summary>
    ''' Starts with one element, IdDowolny, not as an empty array, so Length is 1 before anything is
    ''' chosen.
    ''' </summary>
    Friend DokTypZaznacz() As Integer = {Wybor_Opcji.IdDowolny}

    ''' <summary>
    ''' 17 entries, indices 0 to 16. The position in the array is the index used to look up a
    ''' mnemonic, so inserting an entry shifts every later one.
    ''' </summary>
    Friend FlagiMnem() As String = {"", "Roz", "Wypl", "RachCP", "FS", "KFS", "PA", "ZW", "ZK", "ZD", "FZ", "KFZ", "WZ/RW/MM", "PZ/PW", "Kasa", "Bank", "KM"}

    'Numery ewidencja
    Public Const GTWersjaMin As Short = 5700
#End Region

#Region "Słownik serializacja"
    Friend XSLKamsoftFile As String = "kamsoft_xsl.xsl"


#Region "Dodatkowe opcje dla XML"

    Friend StartowyDir As String = ""

    ''' <summary>
    ''' Dodanie dodatkowej definicji schematu XML
    ''' </summary>
    ''' <value>Wartosc zgodnie ze standardem</value>
    ''' <returns>Wartosc zgodnie ze sandardem</returns>
    ''' <remarks></remarks>
    <XmlAttribute(AttributeName:="schemaLocation",
        Namespace:="http://www.w3.org/2001/XMLSchema-instance")>
    Public schemaLocation As String = "http://www.ks-ewd.pl/osoz-edi/osoz-edi.xsd"


#End Region

#End Region

End Class
