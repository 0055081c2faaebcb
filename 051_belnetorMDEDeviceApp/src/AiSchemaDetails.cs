namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// One AI segment of a GS1 barcode scheme: which AI it is, how long its identifier and data
    /// are, what the content means and where its value comes from.
    /// </summary>
    public class AiSchemaDetails
    {
        /// <summary>
        /// AiSchemaID aus der AiSchemaDetails Tabelle
        /// </summary>
        public int AiSchemaID;

        /// <summary>
        /// Gibt an , ob der Platzhalter im GS1-Code vorhanden ist.
        /// Dieser Platzhalter erstellt sich wie folgt::
        /// z.B. AI 31 (Nettogewicht kg), Netto -------> 3103 00e
        /// 3103 => AI (2 Ziffern), danach kommt eins von den folgenden Ziffern (1,2,3,4,5)
        /// 00e => is der Platzhalter für das Gewicht mit dem die Kilo verschoben werden zum Dezimalpunkt.
        /// </summary>
        public string Platzhalter = string.Empty;

        /// <summary>
        /// Länge des Platzhalter
        /// siehe beispiel in der Eigenschaft Platzhalter.
        /// </summary>
        public int PlatzhalterLaenge;

        /// <summary>
        /// Falls Fifo-Prinzip zum tragen kommt, dann muss hier auf das Datumfeld verwiesen werden
        /// </summary>
        public string Anbruch = string.Empty;

        /// <summary>
        /// Länge des Anbruch
        /// siehe beispiel in der Eigenschaft Anbruch.
        /// </summary>
        public int AnbruchLaenge;

        /// <summary>
        /// AI (2 Zeichen)
        /// </summary>
        public string AI = string.Empty;

        /// <summary>
        /// Gibt an,ob der Platzhalter im GS1-Code vorhanden ist.
        /// </summary>
        public string Inhalt = string.Empty;

        /// <summary>
        /// Beschreibung des AI
        /// </summary>
        public string Bezeichnung = string.Empty;

        /// <summary>
        /// Kurzbezeichnung des AI
        /// </summary>
        public string Kurzbezeichnung = string.Empty;

        /// <summary>
        /// Für welches Zweck wird der Inhalt benutzt. z.B 
        /// <para>0 = Artikel Nummer</para>
        /// <para>2 = Gewicht</para>
        /// <para>4 = Losnummer</para> 
        /// <para>3 = Menge</para>
        /// <para>7 = MHD</para>
        /// </summary>
        public int Typ;

        /// <summary>
        /// AI-Laenge (möglich 2,3 oder 4)
        /// </summary>
        public int BezeichnerLaenge;

        /// <summary>
        /// Feste Last des Datensegmentes
        /// </summary>
        public int Datenlaenge;

        /// <summary>
        /// Gibt an ob der Segment von variabler Längen ist. Falls jaldann gilt für die Datenlaenge den maximalen Wert
        /// </summary>
        public bool VariableDatenlaenge;

        /// <summary>
        /// Gib an, ob das Datensegment pflicht ist oder optional ist.
        /// </summary>
        public bool Pflichtfeld;

        /// <summary>
        /// Gibt an ob der Inhalt änderbar ist
        /// </summary>
        public bool Aenderbar;

        /// <summary>
        /// Gibt an ob der Inhalt in ein Cache gespeichert wird
        /// </summary>
        public bool Cache;

        /// <summary>
        /// Format des Inhaltes
        /// Z.B.
        /// <para>JahrMonatTag</para>
        /// <para>CCDD-DDDD</para>
        /// Hier wird auf die Kommandos in der Klasse Strings zugegriffen
        /// </summary>
        public string Format = string.Empty;

        /// <summary>
        /// Eindeutiger Identifier der internen Datenquelle für den Wert
        /// </summary>
        public int HerkunftID;

        /// <summary>
        /// Beschreibung der Datenquelle des Wertes
        /// </summary>
        public AiSchemaDetailsHerkunft aiSchemaDetailsHerkunft;

        /// <summary>
        /// The source object is created here so Clone and callers can set its fields directly
        /// without a null check.
        /// </summary>
        public AiSchemaDetails()
        {
            this.aiSchemaDetailsHerkunft = new AiSchemaDetailsHerkunft();
        }

        /// <summary>
        /// Builds a new object from the argument rather than from this instance; the method reads
        /// only the ean parameter.
        /// </summary>
        public AiSchemaDetails Clone(AiSchemaDetails ean)
        {
            AiSchemaDetails kopie = new AiSchemaDetails();

            kopie.AiSchemaID = ean.AiSchemaID;
            kopie.AI = ean.AI;
            kopie.Platzhalter = ean.Platzhalter;
            // Platzhalter and PlatzhalterLaenge travel together; the length describes the
            // placeholder part following the AI, as in the weight example.
            kopie.PlatzhalterLaenge = ean.PlatzhalterLaenge;
            kopie.Anbruch = ean.Anbruch;
            // Anbruch names the date field used when FIFO ordering applies; its length is copied
            // alongside it.
            kopie.AnbruchLaenge = ean.AnbruchLaenge;
            kopie.Inhalt = ean.Inhalt;
            kopie.Bezeichnung = ean.Bezeichnung;
            kopie.Kurzbezeichnung = ean.Kurzbezeichnung;
            // Typ selects what the content is used for, for example weight or best-before date,
            // and is copied unchanged.
            kopie.Typ = ean.Typ;
            kopie.BezeichnerLaenge = ean.BezeichnerLaenge;

            // With VariableDatenlaenge set, Datenlaenge is the maximum length of the segment
            // rather than its fixed length.
            kopie.Datenlaenge = ean.Datenlaenge;
            kopie.VariableDatenlaenge = ean.VariableDatenlaenge;

            kopie.Pflichtfeld = ean.Pflichtfeld;
            kopie.Aenderbar = ean.Aenderbar;
            kopie.Cache = ean.Cache;
            kopie.Format = ean.Format;

            // HerkunftID is kept both here and inside aiSchemaDetailsHerkunft; both are copied,
            // and nothing in this class keeps the two in step.
            kopie.HerkunftID = ean.HerkunftID;
            // The source is copied field by field into the copy's own AiSchemaDetailsHerkunft, so
            // changing Wert on the copy leaves the original untouched.
            kopie.aiSchemaDetailsHerkunft.HerkunftID = ean.aiSchemaDetailsHerkunft.HerkunftID;
            kopie.aiSchemaDetailsHerkunft.Typ = ean.aiSchemaDetailsHerkunft.Typ;
            kopie.aiSchemaDetailsHerkunft.Wert = ean.aiSchemaDetailsHerkunft.Wert;

            return kopie;
        }
    }

    /// <summary>
    /// Beschreibung der Datenquelle des Wertes
    /// </summary>
    public class AiSchemaDetailsHerkunft
    {
        /// <summary>
        /// Eindeutiger Identifier der internen Datenquelle für den Wert
        /// interne Relation auf das Feld tabAISchemaDetailsHerkunft.HerkunftID
        /// </summary>
        public int HerkunftID;

        /// <summary>
        /// Typ der Datenquelle für den Wert
        /// Relation auf das Feld tabAISchemaDetailsHerkunft.Typ
        /// </summary>
        public int Typ;

        /// <summary>
        /// Wert aus dem Scancode (falls in der Transaktion der Scancode vorhanden ist.)
        /// </summary>
        public string Wert = string.Empty;
    }
}
