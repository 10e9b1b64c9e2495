/*
 * Writes a BerechnungsDaten to a stream as XML and reads one back, using XmlSerializer and
 * creating a new serializer on each call. Exceptions from either step reach the caller unchanged.
 */
using System;
using System.IO;
using Strombelastbarkeit.Daten;
using System.Xml.Serialization;

namespace Strombelastbarkeit.Utilities
{
    [Obsolete("2012-01-18 (AB): Ist nicht funktionsfähig, weil BerechnungsDaten angepasst werden muss.")]
    class PersistenceManager
    {
        public static void SerializeXML(BerechnungsDaten berechnungsDaten, Stream stream)
        {
            try
            {
                XmlSerializer ser = new XmlSerializer(typeof(BerechnungsDaten));
                ser.Serialize(stream, berechnungsDaten);
            }
            catch (Exception)
            {
                throw;
            }            
        }

        public static BerechnungsDaten DeserializeXML(Stream stream)
        {
            // The cast below assumes the stream's root element describes a BerechnungsDaten.
            BerechnungsDaten res = null;

            try
            {
                XmlSerializer ser = new XmlSerializer(typeof(BerechnungsDaten));
                res = (BerechnungsDaten) ser.Deserialize(stream);
            }
            catch (Exception)
            {
                throw;
            }

            return res;
        }
    }
}
