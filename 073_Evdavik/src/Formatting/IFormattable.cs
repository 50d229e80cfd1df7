/*
 * Formats values of T as text; the convertible variant also parses text back.
 */
namespace Evdavik.Formatting {
  public interface IFormattableType<T> : IFormattableType {
    string Format(T value);
  }

  public interface IConvertibleType<T> : IFormattableType<T> {
    T Parse(string text);
  }
} 
