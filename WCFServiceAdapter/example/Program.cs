// Example of WCFServiceAdapter: sends sensor rows to the sensors database service
// (stubs/SensorsDBService) through ServerDALClient and prints what it answers, including the error
// table of a call the service does not offer.
// Start: WCFServiceAdapterExample.exe [service address]   (default http://127.0.0.1:8733/SensorsDB/)
using System;
using System.Data;
using System.Linq;
using System.ServiceModel;
using WCFServiceAdapter;

namespace WCFServiceAdapterExample
{
    class Program
    {
        static void Main(string[] args)
        {
            string address = args.Length > 0 ? args[0] : "http://127.0.0.1:8733/SensorsDB/";
            ServerDALClient client = new ServerDALClient(new BasicHttpBinding(), new EndpointAddress(address));

            Console.WriteLine("GetData(7): " + client.GetData(7));

            DataSet sensors = new DataSet("Sensors");
            DataTable temperature = sensors.Tables.Add("Temperature");
            temperature.Columns.Add("FarmID", typeof(long));
            temperature.Columns.Add("HouseID", typeof(int));
            temperature.Columns.Add("Value", typeof(double));
            temperature.Rows.Add(1L, 2, 23.5);
            DataSet answer = client.SetTags(sensors, 1);
            Console.WriteLine("SetTags: " + (answer == null ? "sent" : answer.Tables.Count + " tables back"));

            Print("GetLastRecords(1, 2)", client.GetLastRecords(1, 2).Tables[0]);
            Print("GetVersions()", client.GetVersions());
        }

        static void Print(string call, DataTable table)
        {
            Console.WriteLine(call + ": table " + table.TableName);
            foreach (DataRow row in table.Rows)
                Console.WriteLine("  " + string.Join(", ", table.Columns.Cast<DataColumn>().Select(c => c.ColumnName + "=" + row[c])));
        }
    }
}
