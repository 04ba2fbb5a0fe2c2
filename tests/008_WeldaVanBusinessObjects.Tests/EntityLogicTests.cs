/*
 * Declares two test entities and their logic providers. It checks that Save, Invoke and property
 * changes on an entity go through the provider registered for the entity's name, and that
 * WrappedEntity reads property values. It also checks that deleting a note flags it as deleted and
 * cascades through the database. Providers are found by registering this assembly in the test
 * class constructor, which xUnit runs before each test. Note is tied to NoteLogic by the Entity
 * attribute "Note", and Memo to MemoLogic by "Memo".
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Data.Odbc;
using WeldaVan.BusinessObjects.Attributes;
using WeldaVan.BusinessObjects.Data;
using WeldaVan.BusinessObjects.Logic;
using Xunit;

namespace WeldaVan.BusinessObjects.Tests
{
    // An entity as the OData model declares them: a table, a key, a status flag for soft delete.
    [Description("Notes"), Table("dba.testnote")]
    public class Note : Entity
    {
        [Key] public int NoteNo { get; set; }
        /// <summary>
        /// A new Note already holds "A", so this default is applied when the entity is created; a
        /// delete changes the flag to "D".
        /// </summary>
        [DefaultValue("A")] public string statusflag { get; set; }
        public string Text { get; set; }
    }

    // The business logic of Note, found through LogicProviderRepository.ReigsterAssembly.
    [Entity("Note"), CascadeDelete]
    public class NoteLogic : LogicProvider
    {
        /// <summary>
        /// A null or empty text cancels the save with a message, and Save then throws
        /// OperationCanceledException carrying that message.
        /// </summary>
        protected override void OnEntitySaving(EntityChangingEventArgs e)
        {
            var note = (Note)Entity;
            if (string.IsNullOrEmpty(note.Text)) { e.Cancel = true; e.CancellationMessage = "A note needs a text."; }
        }

        /// <summary>
        /// Exporting the method makes it callable by name through Invoke. The argument "times"
        /// arrives as the string "2" and is converted, so a note with text "ab" gives "ABAB".
        /// </summary>
        [Export]
        public string Shout(int times) => string.Concat(System.Linq.Enumerable.Repeat(((Note)Entity).Text.ToUpper(), times));
    }

    // An entity whose property raises the change events, and its provider's handler for them.
    [Description("Memos")]
    public class Memo : Entity
    {
        private string title;
        /// <summary>
        /// Set raises the change events before storing, so the provider's handler can replace the
        /// value that is stored.
        /// </summary>
        public string Title { get { return title; } set { Set(this, ref title, value, nameof(Title)); } }
        public string[] Tags { get; set; }
    }

    [Entity("Memo")]
    public class MemoLogic : LogicProvider
    {
        /// <summary>
        /// The test shows this handler runs when Title is assigned, and its trimmed value is what
        /// gets stored: "  Agenda " becomes "Agenda".
        /// </summary>
        public void OnTitleChanging(Data.PropertyChangingEventArgs e) => e.NewValue = ((string)e.NewValue).Trim();
    }

    public class EntityLogicTests
    {
        public EntityLogicTests()
        {
            // Registration runs before every test, because xUnit builds a new instance of the
            // class for each one.
            LogicProviderRepository.ReigsterAssembly(typeof(NoteLogic).Assembly);
        }

        [Fact]
        public void Save_RunsTheRegisteredProviderWhichMayCancel()
        {
            var note = new Note();
            Assert.Equal("A", note.statusflag);
            var ex = Assert.Throws<OperationCanceledException>(() => note.Save());
            Assert.Equal("A note needs a text.", ex.Message);
            note.Text = "hello";
            note.Save();
        }

        [Fact]
        public void Invoke_CallsTheExportedMethodWithNamedArguments()
        {
            var note = new Note { Text = "ab" };
            Assert.Equal("ABAB", note.Invoke("Shout", new Dictionary<string, object> { { "times", "2" } }));
            // A name with no exported method throws MissingMethodException.
            Assert.Throws<MissingMethodException>(() => note.Invoke("Whisper", new Dictionary<string, object>()));
        }

        [Fact]
        public void PropertyChange_RunsTheProvidersHandlerWhichMayReplaceTheValue()
        {
            var memo = new Memo { Title = "  Agenda " };
            Assert.Equal("Agenda", memo.Title);
        }

        [Fact]
        public void Get_ReadsAPropertyWithoutAValueAsNull()
        {
            var note = new WrappedEntity(new Note());
            // A property that was never set reads as null, and TryGet still reports success.
            Assert.Null(note.Get<string>("Text"));
            Assert.True(note.TryGet("Text", out string text));
            Assert.Null(text);
        }

        [Fact]
        public void Get_ReadsAPropertyHoldingStringsAsTheyAre()
        {
            var memo = new WrappedEntity(new Memo { Tags = new[] { "a", "b" } });
            // A string array comes back as it was stored, through both Get and TryGet.
            Assert.Equal(new[] { "a", "b" }, memo.Get<string[]>("Tags"));
            Assert.True(memo.TryGet("Tags", out string[] tags));
            Assert.Equal(new[] { "a", "b" }, tags);
        }

        [Fact]
        public void Delete_IsSoftAndCascadesThroughTheDatabase()
        {
            // Needs the ODBC data source named in the connection string. The context does not own
            // the connection, which the using block closes.
            using (var connection = new OdbcConnection("DSN=WeldaVanCRM;UID=dba;PWD=sql"))
            using (var context = new DbContext(connection, false))
            {
                connection.Open();
                using (var cmd = connection.CreateCommand())
                {
                    // The temporary table records the id the cascade procedure receives. The test
                    // expects Delete on this note to call the procedure with the note's key.
                    cmd.CommandText = "create temporary table testnote_children (noteno varchar(20)); " +
                        "create or replace procedure dba.cascade_note_children(id varchar) language sql as $$ insert into pg_temp.testnote_children values (id) $$";
                    cmd.ExecuteNonQuery();
                }
                // ThreadContext gives Delete its database context. It is cleared in the finally
                // block so that other tests do not use it.
                Entity.ThreadContext = context;
                try
                {
                    var note = new Note { NoteNo = 42, Text = "x" };
                    Assert.True(note.Delete());
                    // The delete is soft: the row stays and statusflag becomes "D".
                    Assert.Equal("D", note.statusflag);
                    using (var cmd = connection.CreateCommand())
                    {
                        cmd.CommandText = "select noteno from testnote_children";
                        // The procedure received the key 42 as text, which shows the cascade ran.
                        Assert.Equal("42", cmd.ExecuteScalar());
                    }
                }
                finally
                {
                    Entity.ThreadContext = null;
                    using (var cmd = connection.CreateCommand())
                    {
                        // Only the procedure is dropped, because the temporary table goes away
                        // with the session.
                        cmd.CommandText = "drop procedure dba.cascade_note_children(varchar)";
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }
    }
}
