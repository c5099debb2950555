/*
 * Node of a parsed JSON tree. IKBEN tells which of S, I, AR or DIC holds the value, and PA points
 * to the parent.
 */
using System.Collections.Generic;

namespace CU
{
    public class JSONobj
    {
        public string S;
        public int I;
        public JSONobj PA;
        public enum IKBENE { STRING = 0, INT = 1, AR = 2, DIC = 3, NULL = 4, FOUTJSON = 5 };
        public IKBENE IKBEN = IKBENE.FOUTJSON;

        public SortedList<string, JSONobj> DIC = new SortedList<string, JSONobj>();
        public List<JSONobj> AR = new List<JSONobj>();


    }//class JSONobj
}
