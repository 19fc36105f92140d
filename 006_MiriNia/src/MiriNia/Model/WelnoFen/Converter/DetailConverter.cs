/*
 * A Json.NET converter that reads a JSON object into a concrete detail type, chosen by its integer
 * "entity" field. The field is matched against entype.EMANAGER, ETOPSHAREHOLDER, EEVENT and
 * EESTIMATEDETAILS. Other entity values, and tokens that are not objects, give null. Writing emits
 * the value's ToString result as a single JSON string.
 */
using System;
using System.Collections.Concurrent;
using System.Dynamic;
using MiriNia.Model.WelnoFen;
using MiriNia.Model.WelnoFen.unstable.Visitor;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace MiriNia.Model.WelnoFen.Converter
{
    public class DetailConverter : JsonConverter
    {


        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            // json is already in the correct format
            writer.WriteValue(value.ToString());
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            if (reader.TokenType == JsonToken.StartObject)
            {
                // JObject.Load reads the whole object from the reader. ToObject then deserializes
                // it into the chosen type with the same serializer and its settings.
                JObject jo = JObject.Load(reader);
                switch (jo["entity"].Value<int>())
                {
                    case (int)entype.EMANAGER:
                        return jo.ToObject<global::WelnoFen.OfficerData>(serializer);
                    case (int)entype.ETOPSHAREHOLDER:
                        return jo.ToObject<global::WelnoFen.ShareHolderData>(serializer);
                    case (int)entype.EEVENT:
                        return jo.ToObject<global::WelnoFen.UpComingEventData>(serializer);
                    case (int)entype.EESTIMATEDETAILS:
                        return jo.ToObject<global::WelnoFen.EstimatesDetailsValuesData>(serializer);
                };
            }
            return null;
        }

        public override bool CanRead
        {
            get { return true; }
        }

        public override bool CanConvert(Type objectType)
        {
            // Returns true for every type.
            return true;
        }
    }
}
