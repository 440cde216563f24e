/*
 * Picks a class name to suggest for a document. The single class shown in keying modules is chosen
 * if there is one. Otherwise the project's default class is used, but only if it is shown there.
 * Otherwise the result is an empty string.
 */
using Galtarix.Cascade.Project;

namespace Galtarix.Mailroom.BatchEditing
{
   public static class CscProjectExtensions
   {
      /// <summary>
      /// Zero is the "no class" marker, and ids are tested with "&gt; NO_CLASS", so only positive
      /// ids count as found.
      /// </summary>
      private const
         int NO_CLASS = 0;

      public static string
         GetSuggestedClassName
            (this ICscProject cscProject)
      {
         int
            classId = cscProject.GetSuggestedClassId();

         if (classId > NO_CLASS)
         {
            ICscClass
               cscClass = cscProject.get_ClassByID(classId);

            return cscClass.Name;
         }

         // Reached when no class, or several classes, are shown in keying. For example, if classes
         // A and B are both shown and B is the default, B's name is returned.
         if (cscProject.DefaultClassId > NO_CLASS)
         {
            CscClass
               defaultClass = cscProject.get_ClassByID(cscProject.DefaultClassId);

            if (defaultClass.ShowInKeyingModules)
               return defaultClass.Name;
         }

         return string.Empty;
      }


      private static int
         GetSuggestedClassId
            (this ICscProject cscProject)
      {
         int
            suggestedClassId = NO_CLASS;

         // Yields the id of the only shown class, or NO_CLASS when none are shown. The second
         // shown class found returns NO_CLASS at once.
         for (int classIndex = 0; classIndex < cscProject.ClassCount; classIndex++)
         {
            CscClass
               cscClass = cscProject.get_ClassByIndex(classIndex);

            if (cscClass.ShowInKeyingModules)
            {
               if (suggestedClassId != NO_CLASS)
                  return NO_CLASS; // ATTENTION: early exit since there are more than one show-in-keying class

               suggestedClassId = cscClass.ClassID;
            }
         }

         return suggestedClassId;
      }
   }
}
