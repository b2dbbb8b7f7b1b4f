' Sets up the main window at startup. When WPF raises Initialized, the handler minimizes the
' window, shows an indeterminate progress bar, sets the status label and the Dutch instruction
' text, and fills cboType with a fixed list of authorization types. Each list entry pairs a
' display label with a short code string kept in its Tag. The handler ends by selecting the
' leading placeholder entry and hiding the progress bar again. A second handler clears the shared
' m_bContentRendered field when ContentRendered fires. WPF raises Initialized while the window is
' being constructed, so the list and texts are in place before ContentRendered.
Imports System.Data.SqlClient
Imports Microsoft.Web.WebView2.Wpf
Imports System.Data.Odbc
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' WPF raises ContentRendered once, after the window's content has first been rendered. This
    ''' handler only resets m_bContentRendered to False; the field is shared with the rest of this
    ''' partial class.
    ''' </summary>
    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        m_bContentRendered = False
    End Sub

    ''' <summary>
    ''' Runs once when the window finishes initializing, before it is shown, so every control filled
    ''' here already has its content at first display. The steps run in a fixed order: progress bar
    ''' on, status and instruction texts, list items, placeholder selected, progress bar off.
    ''' </summary>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' The window starts minimized; nothing in this handler restores it, so the window stays
        ' minimized until something else changes WindowState.
        WindowState = WindowState.Minimized

        ' The bar is made indeterminate and given a fixed width of 150 while the list is being
        ' built; the last two statements of this handler undo both the visibility and the width.
        WaitingProgressBar.IsIndeterminate = True
        WaitingProgressBar.Width = 150
        WaitingProgressBar.Visibility = Visibility.Visible

        ' The status bar label starts with the ready text before any action has been taken.
        lblStatusBarAccesstext.Content = "Gereed"

        ' This first instance becomes the placeholder entry; the variable is then reassigned to a
        ' fresh ComboBoxItem before every later Add.
        Dim newItem As New ComboBoxItem

        ' Items is filled directly, not through ItemsSource; WPF throws if Items is modified while
        ' ItemsSource is set, so cboType must not be bound. Clearing first means the combo holds
        ' exactly the entries added below, even if the markup declared items of its own.
        cboType.Items.Clear()

        Dim str As String
        str = String.Empty
        ' The instruction text is built by concatenation. Each sentence is followed by vbCrLf, so
        ' in the text block each bullet starts on its own line.
        str = str + "Kies de aanvrager van de machtiging en het type machtiging en voeg zonodig extra documenten toe." + vbCrLf
        str = str + "- Kies géén begroting en voeg op de website van Vecozo de UPT codes toe." + vbCrLf
        str = str + "- Kies één of meer begrotingen met één of meer UPT codes uit de begroting (op de website van Vecozo kunnen alsnog bestanden en UPT codes worden toegevoegd). " + vbCrLf
        str = str + "Alléén UPT codes en bestanden MET een vink worden m" + ChrW(&H89) + "eegestuurd." + vbCrLf
        ' The closing sentence has no trailing line break, so the text ends without an empty line.
        str = str + "Klik na het maken van de keuzes op 'Machtiging aanvragen'."
        txtInstructionAanvragen.Text = str

        ' The placeholder sits at index 0 and has an empty Tag. Code reading the selection can
        ' treat an empty Tag as "no type chosen yet".
        newItem.Content = "< kies type machtiging >"
        newItem.Tag = ""
        cboType.Items.Add(newItem)

        ' A new ComboBoxItem is needed for every entry. A WPF element can have only one logical
        ' parent, so adding the same instance to Items a second time would throw instead of
        ' creating another entry.
        newItem = New ComboBoxItem
        ' Single-digit codes get extra spaces after them so the dashes line up roughly with those
        ' of the two-digit codes in the drop-down. Content is only the visible label; the code
        ' string travels in Tag.
        newItem.Content = "impl8   - Implantaten in de edentate bovenkaak (mondzorg)"
        newItem.Tag = "impl8"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl9   - Implantaten in de edentate onderkaak (mondzorg)"
        newItem.Tag = "impl9"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl10 - Implantaten dentate kaak tandarts (mondzorg)"
        newItem.Tag = "impl10"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl11 - Fronttandvervanging jeugd"
        newItem.Tag = "impl11"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl12 - Aanvraag volledig kunstgebit"
        newItem.Tag = "impl12"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        ' Labels marked (OUD) are added like any other entry; nothing in this handler disables
        ' them or treats them differently.
        newItem.Content = "impl13 - (OUD) Aanvraag klikgebit op implantaten"
        newItem.Tag = "impl13"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl14 - Orthodontie - Bijzondere orthodontische hulp - Schisis"
        newItem.Tag = "impl14"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl15 - Orthodontie - Bijzondere orthodontische hulp - Overig"
        newItem.Tag = "impl15"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl16 - Bijzondere tandheelkunde ZVW"
        newItem.Tag = "impl16"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl17 - Opvullen of repareren van bestaand klikgebit tandarts"
        newItem.Tag = "impl17"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl18 - Opvullen of repareren prothese"
        newItem.Tag = "impl18"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl19 - Aanvraag Bijzondere tandheelkunde Art. 2.7 lid a"
        newItem.Tag = "impl19"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl20 - Aanvraag Bijzondere tandheelkunde Art. 2.7 lid b"
        newItem.Tag = "impl20"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl21 - Aanvraag Bijzondere Tandheelkunde Art. 2.7 lid c"
        newItem.Tag = "impl21"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl22 - Mesostructuur en/of klikgebit op implantaten in de bovenkaak"
        newItem.Tag = "impl22"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl23 - Mesostructuur en/of klikgebit op implantaten in de onderkaak"
        newItem.Tag = "impl23"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl24 - OPT of fluoride bij jeugd"
        newItem.Tag = "impl24"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        ' This entry and the next start their Content and Tag with a capital I, unlike the other
        ' impl codes. A case-sensitive string comparison on Tag therefore has to use exactly
        ' "Impl25" and "Impl28".
        newItem.Content = "Impl25 - MRA"
        newItem.Tag = "Impl25"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "Impl28 - Aanvraagformulier ongevallen - NIET voor Zilveren Kruis en VGZ"
        newItem.Tag = "Impl28"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        ' Entries appear in insertion order, not numeric order: impl44 is shown directly after
        ' Impl28 and before impl29. The ComboBox does not sort its Items.
        newItem.Content = "impl44 - Aanvraagformulier ongevallen incl. Orthodontiecodes - alleen Zilveren Kruis en VGZ"
        newItem.Tag = "impl44"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl29 - Autotransplantaten"
        newItem.Tag = "impl29"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl30 - Orthodontie - Bijzondere orthodontische hulp - A codes"
        newItem.Tag = "impl30"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl31 - Vergoedingen BV Jeugd conform polisvoorwaarden"
        newItem.Tag = "impl31"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl37 - (OUD) Vergoedingen BV Jeugd conform polisvoorwaarden"
        newItem.Tag = "impl37"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl38 - Toeslag ernstig geslonken kaak"
        newItem.Tag = "impl38"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl39 - Noodhulp tandheelkunde RMA-RMO healthcare"
        newItem.Tag = "impl39"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl41 - Orofaciale pijn en disfunctie"
        newItem.Tag = "impl41"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl42 - Bijzondere tandheelkunde kwetsbare patienten > 17 jaar"
        newItem.Tag = "impl42"
        cboType.Items.Add(newItem)

        ' From here, the impl1 to impl7 and impl26 to impl36 entries carry "Specialist" in their
        ' labels. Because they are added after the mondzorg impl codes, they sit later in the list
        ' even though impl1 is numerically the lowest.
        newItem = New ComboBoxItem
        newItem.Content = "impl1   - Specialist - Implantologie edentate bovenkaak"
        newItem.Tag = "impl1"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl2   - Specialist - Implantologie edentate onderkaak"
        newItem.Tag = "impl2"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl3   - Specialist - Implantologie dentate kaak"
        newItem.Tag = "impl3"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl4   - Specialist - Botopbouw betande kaak"
        newItem.Tag = "impl4"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl5   - Specialist - Extractie onder narcose"
        newItem.Tag = "impl5"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl6   - Specialist - Osteotomie"
        newItem.Tag = "impl6"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl7   - Specialist - Parodontale chirurgie"
        newItem.Tag = "impl7"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl26 - Specialist - Aanvraag MRA"
        newItem.Tag = "impl26"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl27 - Specialist - Kaakcorrecties tijdens extracties"
        newItem.Tag = "impl27"
        cboType.Items.Add(newItem)

        ' This Tag is the same string, "impl31", as the earlier "Vergoedingen BV Jeugd" entry.
        ' Code that reads only Tag cannot tell the two selections apart; only the selected item or
        ' its index can.
        newItem = New ComboBoxItem
        newItem.Content = "impl31 - Specialist - Neuscorrectie"
        newItem.Tag = "impl31"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl32 - Specialist - Liposuctie"
        newItem.Tag = "impl32"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl33 - Specialist - Face-, mondhoek- of liplift"
        newItem.Tag = "impl33"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl34 - Specialist - Bovenooglidcorrectie"
        newItem.Tag = "impl34"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl35 - Specialist - Voorhoofds- of wenkbrauwlift"
        newItem.Tag = "impl35"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "impl36 - Specialist - Lipofilling van hoofd- en/of halsgebied"
        newItem.Tag = "impl36"
        cboType.Items.Add(newItem)

        ' The Wlz group starts here. Its codes are added in the order shown (W01, W02, W07, W03,
        ' W06, W09, W05, W08, W04), so their position in the list does not follow their number.
        newItem = New ComboBoxItem
        newItem.Content = "W01 - Wlz - Algehele Anesthesie"
        newItem.Tag = "W01"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "W02 - Wlz - Prothese"
        newItem.Tag = "W02"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "W07 - Wlz - Mesostructuur en/of klikgebit op implantaten in de bovenkaak"
        newItem.Tag = "W07"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "W03 - Wlz - Mesostructuur en/of klikgebit op implantaten in de onderkaak"
        newItem.Tag = "W03"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "W06 - Wlz - Uitgebreid kroon- en brugwerk"
        newItem.Tag = "W06"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "W09 - Wlz - Implantaten in de edentate bovenkaak"
        newItem.Tag = "W09"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "W05 - Wlz - Implantaten in de edentate onderkaak"
        newItem.Tag = "W05"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "W08 - Wlz - Implantaten in de dentate kaak"
        newItem.Tag = "W08"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "W04 - Wlz - Bijzondere orthodontische hulp"
        newItem.Tag = "W04"
        cboType.Items.Add(newItem)

        ' The M group repeats many of the earlier mondzorg impl descriptions under M codes. For
        ' example, M01 and impl8 have the same label text but different Tag values.
        newItem = New ComboBoxItem
        newItem.Content = "M01 - Implantaten in de edentate bovenkaak"
        newItem.Tag = "M01"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M02 - Implantaten in de edentate onderkaak"
        newItem.Tag = "M02"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M03 - Implantaten dentate kaak tandarts"
        newItem.Tag = "M03"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M04 - Fronttandvervanging jeugd"
        newItem.Tag = "M04"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M05 - Aanvraag volledig kunstgebit"
        newItem.Tag = "M05"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M07 - Bijzondere orthodontische hulp schisis"
        newItem.Tag = "M07"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M08 - Bijzondere orthodontische hulp overig"
        newItem.Tag = "M08"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M09 - Bijzondere tandheelkunde"
        newItem.Tag = "M09"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M10 - Vervanging mesostructuur en/of opvullen, repareren van bestaand klikgebit"
        newItem.Tag = "M10"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M11 - Opvullen of repareren prothese"
        newItem.Tag = "M11"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M12 - Aanvraag machtiging bijzondere tandheelkunde"
        newItem.Tag = "M12"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M13 - Bijzondere tandheelkunde, lichamelijk geestelijke beperking"
        newItem.Tag = "M13"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M14 - Bijzondere tandheelkunde, medisch gecompromitteerd"
        newItem.Tag = "M14"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M15 - Mesostructuur en/of klikgebit op implantaten in de bovenkaak"
        newItem.Tag = "M15"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M16 - Mesostructuur en/of klikgebit op implantaten in de onderkaak"
        newItem.Tag = "M16"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M17 - OPT of fluoride bij jeugd"
        newItem.Tag = "M17"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M18 - MRA"
        newItem.Tag = "M18"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M19 - Ongevallen - NIET voor Zilveren Kruis en VGZ"
        newItem.Tag = "M19"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        ' As with impl44 in the impl group, M27 is placed directly after M19 and ahead of M20, so
        ' the two accident entries appear next to each other.
        newItem.Content = "M27 - Ongevallen incl. Orthodontiecodes - alleen Zilveren Kruis en VGZ"
        newItem.Tag = "M27"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M20 - Autotransplantaten"
        newItem.Tag = "M20"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M21 - Orthodontie met A-codes"
        newItem.Tag = "M21"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M22 - Vergoedingen BV Jeugd conform polisvoorwaarden"
        newItem.Tag = "M22"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        ' The Content text is shown to the user exactly as written; the Tag, M23, is the value
        ' that identifies the choice.
        newItem.Content = "M23 - Toeslag ernsthg geslonken kaak"
        newItem.Tag = "M23"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M24 - Noodhulp tandheelkunde RMA-RMO healthcare"
        newItem.Tag = "M24"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M25 - Orofaciale pijn en disfunctie"
        newItem.Tag = "M25"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "M26 - Kwetsbare patiënten > 17 jaar"
        newItem.Tag = "M26"
        cboType.Items.Add(newItem)

        ' The K group holds the specialist codes K01 to K09, added in ascending order, with labels
        ' that match the impl1 to impl7, impl27 and impl26 specialist entries.
        newItem = New ComboBoxItem
        newItem.Content = "K01 - Specialist - Implantologie edentate bovenkaak"
        newItem.Tag = "K01"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "K02 - Specialist - Implantologie edentate onderkaak"
        newItem.Tag = "K02"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "K03 - Specialist - Implantologie dentate kaak"
        newItem.Tag = "K03"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "K04 - Specialist - Botopbouw betande kaak"
        newItem.Tag = "K04"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "K05 - Specialist - Extractie onder narcose"
        newItem.Tag = "K05"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "K06 - Specialist - Osteotomie"
        newItem.Tag = "K06"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "K07 - Specialist - Parodontale chirurgie"
        newItem.Tag = "K07"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "K08 - Specialist - Kaakcorrecties tijdens extracties"
        newItem.Tag = "K08"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "K09 - Specialist - MRA"
        newItem.Tag = "K09"
        cboType.Items.Add(newItem)

        ' The X group follows the K group. Its entries are added in the order shown, not sorted by
        ' code.
        newItem = New ComboBoxItem
        newItem.Content = "X03 - Specialist - Neuscorrectie"
        newItem.Tag = "X03"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "X09 - Specialist - Liposuctie"
        newItem.Tag = "X09"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "X99 - Specialist - Face-, mondhoek- of liplift"
        newItem.Tag = "X99"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "X02 - Specialist - Bovenooglidcorrectie"
        newItem.Tag = "X02"
        cboType.Items.Add(newItem)

        ' Both this entry and the previous one use the Tag "X02" and show "X02" in their labels. A
        ' lookup by Tag would find the Bovenooglidcorrectie entry first.
        newItem = New ComboBoxItem
        newItem.Content = "X02 - Specialist - Voorhoofds- of wenkbrauwlift"
        newItem.Tag = "X02"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "X05 - Specialist - Lipofilling van hoofd- en/of halsgebied"
        newItem.Tag = "X05"
        cboType.Items.Add(newItem)

        ' All four Pilot tags begin with the lowercase "pilot". The last three append an M code
        ' that also appears earlier as a plain Tag, for example "pilotM01" next to "M01", so a
        ' prefix test for "pilot" matches all four.
        newItem = New ComboBoxItem
        newItem.Content = "Pilot - Mondzorg"
        newItem.Tag = "pilot"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "Pilot - Implantaten in de edentate bovenkaak"
        newItem.Tag = "pilotM01"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "Pilot - Implantaten in de edentate onderkaak"
        newItem.Tag = "pilotM02"
        cboType.Items.Add(newItem)

        newItem = New ComboBoxItem
        newItem.Content = "Pilot - Opvullen of repareren van bestaand klikgebit tandarts"
        newItem.Tag = "pilotM10"
        cboType.Items.Add(newItem)

        ' Selecting index 0 shows the placeholder. Moving the selection from -1 to 0 raises
        ' SelectionChanged, so any handler attached to cboType runs at this point during
        ' initialization and sees an empty Tag.
        cboType.SelectedIndex = 0
        ' The progress bar is hidden and its width set back to 0. Hidden keeps its layout slot, so
        ' the zero width is what stops it from taking up space in the status bar.
        WaitingProgressBar.Visibility = Visibility.Hidden
        WaitingProgressBar.Width = 0

    End Sub

End Class
