// Stand-in for Jayrock's Jayrock.Json.JsonArray: a JSON array the plugin indexes by position
// (late-bound x(0)). Filled by JsonConvert.Import through Newtonsoft.Json.
namespace Jayrock.Json
{
	public class JsonArray : System.Collections.ArrayList
	{
	}
}
