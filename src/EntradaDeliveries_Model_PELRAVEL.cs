/*
 * Data holder for a report: an integer id, a date kept as a string, and a list of strings, each
 * stored in a private field behind a property.
 */
using System.Collections.Generic;

namespace GalroRix
{
    public class EntradaDeliveries_Model_PELRAVEL
    {
        private int _iD_Report;
        public int iD_Report { get { return _iD_Report; } set { this._iD_Report = value; } }

        private string _Fecha;
        public string Fecha { get { return _Fecha; } set { this._Fecha = value; } }

        private List<string> _Fichero;
        public List<string> Fichero { get { return _Fichero; } set { this._Fichero = value; } }

        public EntradaDeliveries_Model_PELRAVEL()
        {
            // Starts the list empty so callers can add to it without a null check.
            this.Fichero = new List<string>();
        }

    }
}
