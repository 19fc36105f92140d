/*
 * Contract for a table result that gives one value, a nullable value per key, and a dictionary of
 * values.
 */
using System;
using System.Collections.Generic;

namespace MiriNia.Model.WelnoFen
{
    internal interface ItableResult
    {
        Double getValue();

        Nullable<Double> getData(String key);

        Dictionary<String, Object> getDicoValue();
    }
}
