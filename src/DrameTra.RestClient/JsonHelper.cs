/*
 * Turns a JSON string into an object of a given type with DataContractJsonSerializer, by copying
 * its UTF-8 bytes into a memory stream and reading them back.
 */
using System.IO;
using System.Runtime.Serialization.Json;
using System.Text;

namespace DrameTra.RestClient
{
    public class JsonHelper
    {
        public object JsonStringToObject(string json, System.Type tp)
        {
            MemoryStream stream = new MemoryStream();
            byte[] buffer = Encoding.UTF8.GetBytes(json);
            stream.Write(buffer, 0, buffer.Length);
            DataContractJsonSerializer ser = new DataContractJsonSerializer(tp);
            // Rewinds after the write, otherwise ReadObject starts at the end and finds nothing.
            stream.Position = 0;
            object result = ser.ReadObject(stream);
            stream.Dispose();
            return result;                
        }
    }
}
