// Stand-in for Jayrock's Jayrock.Json.JsonObject: a JSON object the plugin reads by key
// (default indexer, IDictionary Item/Count). Filled by JsonConvert.Import through Newtonsoft.Json.
namespace Jayrock.Json
{
	public class JsonObject : System.Collections.DictionaryBase
	{
		public object this[string key]
		{
			get { return InnerHashtable[key]; }
			set { InnerHashtable[key] = value; }
		}
	}
}
