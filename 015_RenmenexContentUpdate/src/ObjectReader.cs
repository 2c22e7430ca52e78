using System;

namespace Renmenex.ContentUpdate
{
  /// <summary>
  /// Reads an object's public properties by name as text: Get("name") is the value of property "name",
  /// null when it holds none. An unknown name throws.
  /// </summary>
  public class ObjectReader<T>
  {
    private readonly T item;

    public ObjectReader(T item)
    {
      this.item = item;
    }

    public string Get(string propertyName)
    {
      var property = typeof(T).GetProperty(propertyName);
      if (property == null)
        throw new ArgumentException(string.Format("{0} has no property '{1}'", typeof(T).Name, propertyName));
      var value = property.GetValue(item, null);
      return value == null ? null : Convert.ToString(value);
    }
  }
}
