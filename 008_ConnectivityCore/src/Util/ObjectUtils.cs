/*
 * Turns any object into BinaryFormatter bytes and back again. One pair of methods wraps those
 * bytes in Base64 text and the other uses them raw, and the output of each serialize method is
 * meant for its matching deserialize method.
 */
using System;
using System.Runtime.Serialization.Formatters.Binary;
using System.IO;

namespace Connectivity.Core.Util
{
    public class ObjectUtils
    {
        public static String SerializeObjectToString(Object obj)
        {
            System.Runtime.Serialization.IFormatter formatter = new BinaryFormatter();
            MemoryStream stream = new MemoryStream();
            // Serialize throws when the object graph contains a type that is not marked
            // serializable.
            formatter.Serialize(stream, obj);
            stream.Close();
            // MemoryStream.ToArray still returns the written bytes after Close, so closing the
            // stream first loses nothing.
            byte[] arr = stream.ToArray();
            String objInfo = Convert.ToBase64String(arr);
            return (objInfo);
        }

        public static Object DeserializeObjectFromString(String objInfo)
        {
            System.Runtime.Serialization.IFormatter formatter = new BinaryFormatter();
            // Throws FormatException if the text is not valid Base64, before any deserializing
            // starts.
            byte[] arr = Convert.FromBase64String(objInfo);
            MemoryStream stream = new MemoryStream(arr);
            Object obj = formatter.Deserialize(stream);
            stream.Close();
            return (obj);
        }

        public static byte[] SerializeObjectToBinary(Object obj)
        {
            System.Runtime.Serialization.IFormatter formatter = new BinaryFormatter();
            MemoryStream stream = new MemoryStream();
            formatter.Serialize(stream, obj);
            stream.Close();
            byte[] arr = stream.ToArray();
            return (arr);
        }

        public static Object DeserializeObjectFromBinary(byte[] objBytes)
        {
            System.Runtime.Serialization.IFormatter formatter = new BinaryFormatter();
            MemoryStream stream = new MemoryStream(objBytes);
            Object obj = formatter.Deserialize(stream);
            stream.Close();
            return (obj);
        }
    }
}
