namespace Strombelastbarkeit
{
    /// <summary>
    /// What the window determines: the permissible current for a cross-section, or the smallest
    /// cross-section for a current. Betriebsstrom is the default, as its radio button is checked in
    /// the XAML.
    /// </summary>
    public enum BerechnungsModus
    {
        Betriebsstrom,
        Querschnitt
    }
}
