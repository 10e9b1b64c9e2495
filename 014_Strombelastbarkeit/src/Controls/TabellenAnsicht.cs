using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using SyviNor;

namespace Strombelastbarkeit.Controls
{
    /// <summary>
    /// Lays out one table view of the window: the cross-sections as rows against the columns of the
    /// view. The row and column of the current choice are highlighted, their crossing in bold. A
    /// missing value (NaN) stays empty; a null list of cross-sections gives the header row only.
    /// </summary>
    internal static class TabellenAnsicht
    {
        public static void Fuellen(Grid grid, IList<string> spalten, List<double> querschnitte, Func<int, double, double> wert, int aktiveSpalte, double aktiverQuerschnitt)
        {
            grid.Children.Clear();
            grid.RowDefinitions.Clear();
            grid.ColumnDefinitions.Clear();
            if (querschnitte == null) querschnitte = new List<double>();
            for (int s = 0; s <= spalten.Count; s++) grid.ColumnDefinitions.Add(new ColumnDefinition { Width = GridLength.Auto });
            for (int z = 0; z <= querschnitte.Count; z++) grid.RowDefinitions.Add(new RowDefinition { Height = GridLength.Auto });

            Zelle(grid, 0, 0, "S [mm²]", true, false);
            for (int s = 0; s < spalten.Count; s++) Zelle(grid, 0, s + 1, spalten[s], true, s == aktiveSpalte);
            for (int z = 0; z < querschnitte.Count; z++)
            {
                bool aktiveZeile = clsMathe.DoubleEqual(querschnitte[z], aktiverQuerschnitt, 0.00001);
                Zelle(grid, z + 1, 0, querschnitte[z].ToString(), true, aktiveZeile);
                for (int s = 0; s < spalten.Count; s++)
                {
                    double w = wert(s, querschnitte[z]);
                    Zelle(grid, z + 1, s + 1, double.IsNaN(w) ? "" : w.ToString("0.#"), aktiveZeile && s == aktiveSpalte, aktiveZeile || s == aktiveSpalte);
                }
            }
        }

        /// <summary>
        /// Reference current Imax30 of the given cross-section, NaN if the list is null or has none.
        /// </summary>
        public static double Imax30(IEnumerable<Kabel.Strombelastbarkeit> werte, double querschnitt)
        {
            if (werte == null) return double.NaN;
            return werte.Where(o => clsMathe.DoubleEqual(o.Querschnitt, querschnitt, 0.00001)).Select(o => o.Imax30).DefaultIfEmpty(double.NaN).First();
        }

        private static void Zelle(Grid grid, int zeile, int spalte, string text, bool fett, bool markiert)
        {
            Border zelle = new Border
            {
                BorderBrush = Brushes.LightGray,
                BorderThickness = new Thickness(0.5),
                Background = markiert ? Brushes.LightSteelBlue : Brushes.Transparent,
                Child = new TextBlock { Text = text, Margin = new Thickness(4, 1, 4, 1), HorizontalAlignment = HorizontalAlignment.Right, FontWeight = fett ? FontWeights.Bold : FontWeights.Normal }
            };
            Grid.SetRow(zelle, zeile);
            Grid.SetColumn(zelle, spalte);
            grid.Children.Add(zelle);
        }
    }
}
