// Stand-in for Jayrock's Jayrock.Json.Conversion.JsonConvert.Import: parses JSON text with
// Newtonsoft.Json into JsonObject / JsonArray / plain values (string, number, bool, null).
using System;
using System.IO;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Jayrock.Json.Conversion
{
	public static class JsonConvert
	{
		public static object Import(string text)
		{
			using (JsonTextReader reader = new JsonTextReader(new StringReader(text)))
			{
				reader.DateParseHandling = DateParseHandling.None;
				// Numbers come back as decimal here, and date-like strings stay strings, while
				// Jayrock gives numbers as JsonNumber.
				reader.FloatParseHandling = FloatParseHandling.Decimal;
				return FromToken(JToken.Load(reader));
			}
		}

		public static object Import(Type type, string text)
		{
			object value = Import(text);
			if (value == null || type.IsInstanceOfType(value))
				return value;
			return Convert.ChangeType(value, type);
		}

		private static object FromToken(JToken token)
		{
			switch (token.Type)
			{
				case JTokenType.Object:
					JsonObject obj = new JsonObject();
					foreach (JProperty property in ((JObject)token).Properties())
						obj[property.Name] = FromToken(property.Value);
					return obj;
				case JTokenType.Array:
					JsonArray array = new JsonArray();
					foreach (JToken item in (JArray)token)
						array.Add(FromToken(item));
					return array;
				default:
					return ((JValue)token).Value;
			}
		}
	}
}
