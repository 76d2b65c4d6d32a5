/*
 * Checks that a Document counts as unsaved once its Text is set, even when the text is unchanged,
 * and that DocumentCollection gives back each added document by the index that Add returned.
 */
using Xunit;

namespace Notepad.Tests
{
    public class DocumentTests
    {
        [Fact]
        public void DocumentIsUnsavedOnceItsTextIsSet()
        {
            Document doc = new Document("a.txt", "/tmp/a.txt");
            Assert.False(doc.IsDirty);

            doc.Text = "hello";
            Assert.True(doc.IsDirty);

            // Saving clears the flag; setting the same text again marks it unsaved anyway.
            doc.IsDirty = false;
            doc.Text = "hello";
            Assert.True(doc.IsDirty);
        }

        [Fact]
        public void CollectionAddsAndReturnsTypedDocumentsByIndex()
        {
            DocumentCollection<Document> docs = new DocumentCollection<Document>();
            Document first = new Document(), second = new Document();

            // Add returns the zero-based index, so the first document gets 0 and the second 1.
            Assert.Equal(0, docs.Add(first));
            Assert.Equal(1, docs.Add(second));
            Assert.Same(second, docs[1]);
            // Two documents made in a row are expected to get different IDs.
            Assert.NotEqual(first.ID, second.ID);
        }
    }
}
