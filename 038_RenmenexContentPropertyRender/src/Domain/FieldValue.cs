/*
 * Holds one field's string value together with its identifier and FieldKey.
 */
namespace Renmenex.ContentProperty.Render.Domain{public class FieldValue{
public string Id{get;set;}
public string Value{get;set;}public FieldKey FieldKey{get;set;}}}
