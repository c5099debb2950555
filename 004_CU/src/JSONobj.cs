using System.Collections.Generic;

namespace CU
{
    public class JSONobj
    {
        public string S;
        public int I;
        public JSONobj PA;
        public enum IKBENE { IKBEN_S = 0, IKBEN_I = 1, IKBEN_AR = 2, IKBEN_DIC = 3, IKBENnull = 4, IKBENERROR = 5,
            STRING = IKBEN_S, INT = IKBEN_I, AR = IKBEN_AR, ARRAYL = IKBEN_AR, LA = IKBEN_AR, DIC = IKBEN_DIC, DICL = IKBEN_DIC, RE = IKBEN_DIC, NULL = IKBENnull, FOUTJSON = IKBENERROR };
        public IKBENE IKBEN = IKBENE.IKBENERROR;

        public SortedList<string, JSONobj> DIC = new SortedList<string, JSONobj>();
        public List<JSONobj> AR = new List<JSONobj>();


    }//class JSONobj
}
