/*
 * Builds the chain of ancestors for an entity, from the entity itself up through its parents.
 * Invoke reads the owner.table name from the entity's TableAttribute and starts GetAncestors.
 * GetAncestors loads the table's display definition, fetches the record through an authenticated
 * HTTP GET to a local OData query, and fills description templates from the returned JSON. It then
 * follows the table's ancestor link through the record's foreign key value and recurses, raising
 * the sequence by one each step.
 */
using WeldaVan.BusinessObjects;
using WeldaVan.BusinessObjects.Attributes;
using WeldaVan.BusinessObjects.Data;
using WeldaVan.BusinessObjects.Extensions;
using WeldaVan.UI;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Reflection;
using System.IO;
using System.Data.Common;
using System.Text.RegularExpressions;
using System.Net;
using Newtonsoft.Json;
using System.Web;

namespace WeldaVan.OData.Configuration
{
    /// <summary>
    /// Provides the ability to get ancestors for an object
    /// </summary>
    class GetAncestorsAttribute : CommonLogicAttribute
    {
        public override Type ReturnType => typeof(Ancestors);
        /// <summary>
        /// Matches {path} placeholders. Group 1 holds the text between the braces, which cannot
        /// contain a closing brace.
        /// </summary>
        private static Regex regex = new Regex("\\{([^}]+)\\}");
        /// <summary>
        /// Resolves each placeholder against the response's first record by walking its
        /// dot-separated path through nested dictionaries, e.g. with value[0]["Code"] = 42 the
        /// format "Item {Code}" becomes "Item 42". A null step renders as empty text. A missing
        /// key, or a value that is not a dictionary, raises MissingMemberException.
        /// </summary>
        private static string FormatString(string format, ODataResponse entity)
        {
            if (string.IsNullOrWhiteSpace(format))
            {
                return string.Empty;
            }
            var matches = regex.Matches(format);

            string result = format;
            foreach (Match match in matches)
            {
                object obj = entity.value[0];
                string[] properties = match.Groups[1].Value.Split('.');
                foreach (var prop in properties)
                {
                    if (obj == null)
                    {
                        // property doesn't exist - just evaluate as a blank
                        break;
                    }
                    try
                    {
                        obj = (((Dictionary<string, object>)obj)[prop]);
                    }
                    catch (Exception)
                    {
                        throw new MissingMemberException($"Unable to evaluate property path '{match.Groups[1].Value}' property '{prop}'.");
                    }
                }
                // Replace swaps every occurrence at once, so a repeated placeholder finds nothing
                // left to replace on its later matches.
                result = result.Replace(match.Groups[0].Value, obj?.ToString() ?? "");
            }
            return result;
        }
        /// <summary>
        /// Holds the OData JSON body, whose records arrive in the value array.
        /// </summary>
        private class ODataResponse
        {
            public Dictionary<string, object>[] value;
        }

        /// <summary>
        /// sequence counts steps away from the starting entity, with 0 for the entity itself. Only
        /// the first definition row is used. If there is none, the chain ends here with an empty
        /// list.
        /// </summary>
        private static List<Ancestor> GetAncestors(string tableOwner, string tableName, string objectId, Type entityType, DbConnection conn, HttpRequest request, int sequence)
        {
            ODataResponse objects;
            List<Ancestor> results = new List<Ancestor>();
            using (DbCommand command = conn.CreateCommand())
            {
                command.CommandText = @"
                   select title1, desc1, title2, desc2, title3, desc3, title4, desc4, query, icon1616, o.objecttype
                    from dba.system_ancestorviewdef v
                    join dba.system_object o on o.objecttype = v.objecttype
                    join dba.system_image img on o.explorerpicture = img.imageindex
                    where o.tableowner = ? and o.tablename = ?";
                // The positional parameters fill the two ? markers in order: owner first, then
                // table name.
                command.Parameters.AddWithValue("", tableOwner);
                command.Parameters.AddWithValue("", tableName);
                using (DbDataReader reader = command.ExecuteReader())
                {
                    // Should only be one list as we are only getting a single object in the query 
                    if (reader.Read())
                    {
                        var record = new Ancestor
                        {
                            Description = reader.GetValue<string>("desc1"),
                            Description2 = reader.GetValue<string>("desc2"),
                            Description3 = reader.GetValue<string>("desc3"),
                            Description4 = reader.GetValue<string>("desc4"),
                            Title = reader.GetValue<string>("title1"),
                            Title2 = reader.GetValue<string>("title2"),
                            Title3 = reader.GetValue<string>("title3"),
                            Title4 = reader.GetValue<string>("title4"),
                            ObjectType = reader.GetValue<string>("objecttype"),
                            ObjectId = objectId,
                            Sequence = sequence
                        };

                        string curSize = "16";
                        string icon = reader.GetValue<string>("icon1616");
                        // ProcessSystemImagePath may change curSize through ref. The icon path is
                        // then rebuilt with that size as a folder, so x.png in folder img with
                        // size 16 becomes x.png in img/16.
                        icon = UI.Resources.ResourceManager.ProcessSystemImagePath(icon, ref curSize);
                        record.Icon = Path.Combine(Path.GetDirectoryName(icon), curSize, Path.GetFileName(icon));

                        var query = reader.GetValue<string>("query");

                        // {objectId} in the definition's relative query is replaced with the
                        // current id. The caller's Authorization header is forwarded, so the local
                        // request runs with the same credentials.
                        HttpWebRequest httprequest = (HttpWebRequest)WebRequest.Create($@"http://localhost/{query.Replace("{objectId}", objectId)}");
                        httprequest.Method = "GET";
                        httprequest.Headers.Add("Authorization", request.Headers.GetValues("Authorization").First());
                        string queryresult;
                        try
                        {
                            using (var response = (HttpWebResponse)httprequest.GetResponse())
                            using (var reader1 = new StreamReader(response.GetResponseStream()))
                            {
                                queryresult = reader1.ReadToEnd();
                            }
                        }
                        catch (WebException ex)
                        {
                            // An HTTP error that carries a body is rethrown with the body text as
                            // its message. Failures without a response propagate unchanged.
                            if (ex.Response != null)
                            {
                                using (var response = (HttpWebResponse)ex.Response)
                                using (var reader1 = new StreamReader(response.GetResponseStream()))
                                {
                                    throw new Exception(reader1.ReadToEnd());
                                }
                            }
                            else
                            {
                                throw;
                            }
                        }

                        // Both FormatString and the ancestor lookup below read value[0] of this
                        // response as a dictionary keyed by property name.
                        objects = JsonConvert.DeserializeObject<ODataResponse>(queryresult, new JsonDictionaryConverter());

                        record.Description = FormatString(record.Description, objects);
                        record.Description2 = FormatString(record.Description2, objects);
                        record.Description3 = FormatString(record.Description3, objects);
                        record.Description4 = FormatString(record.Description4, objects);
                        results.Add(record);
                    }
                    else
                    {
                        return results;
                    }
                }
            }

            using (DbCommand command = conn.CreateCommand())
            {
                // Lists the table's ancestor links, highest hierarchysequence first.
                command.CommandText = @"
                    SELECT ancestortableowner, ancestortablename, d.columnname
                    FROM dba.system_object o1
                    JOIN dba.system_ancestordef d on o1.tablename = d.tablename and o1.tableowner = d.tableowner
                    JOIN dba.system_object o2 on o2.tablename = d.ancestortablename and o2.tableowner = d.ancestortableowner
                    WHERE o1.tableowner = ? and o1.tablename = ?
                    ORDER by o2.hierarchysequence desc";
                command.Parameters.AddWithValue("", tableOwner);
                command.Parameters.AddWithValue("", tableName);
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var columnname = reader.GetValue<string>("columnname");
                        if (columnname != null)
                        {
                            var reflection = ReflectionCache.Get(entityType);
                            foreach (var prop in reflection.PublicInstanceProperties)
                            {
                                // A link applies to the entity property whose
                                // DataRelationshipAttribute column equals the link's column. That
                                // property's ForeignKeyAttribute names the record field that holds
                                // the parent id.
                                if (prop.GetCustomAttribute<DataRelationshipAttribute>()?.ColumnName == columnname)
                                {
                                    EntityConfiguration.Of(reflection.Type);
                                    var relationshipName = prop.GetCustomAttribute<ForeignKeyAttribute>().Name;
                                    if (objects.value[0].ContainsKey(relationshipName))
                                    {
                                        var nextObjectId = objects.value[0][relationshipName]?.ToString();
                                        if (nextObjectId != null)
                                        {
                                            // Recurses with the parent's table and the property's
                                            // type. The early return means only the first link
                                            // with a non-null parent id is followed, so entity,
                                            // parent and grandparent get sequences 0, 1 and 2.
                                            var result = GetAncestors(reader.GetValue<string>("ancestortableowner"), reader.GetValue<string>("ancestortablename"), nextObjectId, prop.PropertyType, conn, request, sequence + 1);
                                            results.AddRange(result);
                                            return results;
                                        }
                                    }

                                }
                            }
                        }
                    }
                    // Reached when no link yields a parent id, which ends the chain at this level.
                    return results;
                }
            }
        }

        /// <summary>
        /// The Table name must have the form owner.table, and HttpContext.Current must hold the
        /// request whose Authorization header is forwarded.
        /// </summary>
        public override object Invoke(Entity entity, object[] args)
        {
            var connection = entity.Context.Database.Connection;
            var type = entity.GetType();
            var attr = ReflectionCache.Get(type).GetAttribute<TableAttribute>().First();

            string[] table = attr.Name.Split('.');
            // Sorting by descending Sequence puts the most distant ancestor first and the entity
            // itself, at sequence 0, last.
            var ancestors = GetAncestors(table[0], table[1], entity.Configuration.GetKey(entity, true), type, connection, HttpContext.Current.Request, 0).OrderByDescending(a => a.Sequence).ToArray();

            return new Ancestors(ancestors);
        }
    }
}
