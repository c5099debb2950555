/*
 * Sends one JSON command to LS_BASEURL as an HTTP POST and returns the response body as text.
 * Failures come back as strings beginning with "ERROR", so callers test that prefix. These cover
 * too many failed logins, an invalid URL, an unreachable server, a body of exactly "0", and any
 * error while reading the response. That last case also shows an alert.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Net;
using System.Xml.Serialization;

namespace CU
{
    public class JSONClass
    {
        public string LS_BASEURL;

        public string SEND_COMMAND(string MYCOMMAND)
        {

            // Sending is refused once the counter exceeds 5, that is from the sixth counted
            // failure on.
            if (G.LOGINERRORCNT > 5)
            {
                MessageBox.Show("opgepast er zijn reeds meer dan 5 verkeerde login pogingen: stop programma, wacht 10 minuten en begin dan opnieuw");
                return "ERROR";
            }

            WebRequest httpWebRequest;
            try
            {
                httpWebRequest = WebRequest.Create(LS_BASEURL);
            }
            catch  { return "ERROR BADSERVER"; }

            

            // The request carries the current Windows user's credentials.
            httpWebRequest.Credentials = CredentialCache.DefaultCredentials;



            httpWebRequest.Method = "POST";
            httpWebRequest.ContentType = "application/json";

            string response;

            Stream requestStream;

            try
            {
                requestStream = httpWebRequest.GetRequestStream();
            }
            catch { return "ERROR SERVER NIET BEREIKBAAR"; }
            

            byte[] requestBytes = System.Text.Encoding.UTF8.GetBytes(MYCOMMAND);
            requestStream.Write(requestBytes, 0, requestBytes.Length);
            requestStream.Close();



            WebResponse webResponse = null;
            try
            {
                webResponse = httpWebRequest.GetResponse();
                response = ((HttpWebResponse)webResponse).StatusDescription;

                // Get the stream containing content returned by the server.

                requestStream = webResponse.GetResponseStream();
                StreamReader reader = new StreamReader(requestStream);
                String RESULT = reader.ReadToEnd();

                
                // A body of exactly "0" is reported as a failed login, not returned as data.
                if (RESULT == "0")
                {
                    response = "ERROR Login Failed";
                    webResponse.Close();
                    return response;
                }

                response = RESULT;

                // Clean up the streams.
                reader.Close();
                requestStream.Close();
                webResponse.Close();


                return response;
            }
            catch (Exception ex)
            {
                if (webResponse != null) webResponse.Close();
                G.U.ShowAlert(ex.Message);

                return "ERROR";
            }



        }//SEND_COMMAND 

    }// class JSONClass
}
