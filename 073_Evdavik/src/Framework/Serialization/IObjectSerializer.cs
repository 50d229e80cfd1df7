/*
 * Converts objects to and from strings, either whole or as one named member; the generic overloads
 * take the type as T, and the others take it as a Type argument.
 */
using System;

namespace Evdavik.Framework.Serialization {
  public interface IObjectSerializer {
    object Deserialize(string source, Type elementType);

    T Deserialize<T>(string source);

    string Serialize(object newobject);

    object DeserializeMember(string member, string source, Type elementType);

    T DeserializeMember<T>(string member, string source);

    string SerializeMember<T>(string member, T newobject);

    bool MostCompactForm { get; set; }
  }

}
