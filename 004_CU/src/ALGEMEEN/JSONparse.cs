/*
 * Declares JSONparse, a public class in CU.ALGEMEEN that has no members.
 */
using Newtonsoft.Json.Linq;

namespace CU.ALGEMEEN
{
    public class JSONparse
    {

    }
}
