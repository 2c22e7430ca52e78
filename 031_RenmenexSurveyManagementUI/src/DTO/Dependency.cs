/*
 * Builds a tree of survey dependencies from flat stored procedure rows. A row with a DependencyId
 * is a leaf linking a question and an answer. A row without one is a group whose Children are
 * filled by recursion. ConvertDependencies selects the rows under one parent and recurses into
 * each group row to build that group's subtree. Each item's DependencyType tells leaves and groups
 * apart.
 */
using Renmenex.SurveyManagement.DAL;
using System.Collections.Generic;
using System.Linq;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class Dependency : DependencyItem
    {
        public int SurveyQuestionId { get; set; }

        public int SurveyAnswerId { get; set; }

        public Dependency()
        {
            // Sets the discriminator so readers can tell leaves from groups by DependencyType.
            DependencyType = DependencyTypes.dependency;
        }
    }

    public class DependencyGroup : DependencyItem
    {
        public byte GroupTypeId;
   
        public List<DependencyItem> Children = new List<DependencyItem>();

        public DependencyGroup()
        {
            DependencyType = DependencyTypes.dependencyGroup;
        }
    }

    public abstract class DependencyItem
    {
      
        public enum DependencyTypes : byte
        {
            dependencyGroup = 1,
            dependency = 2
        }

        public DependencyTypes DependencyType;
     
        public int Id { get; set; }
    
        public int ParentId { get; set; }

        public static List<DependencyItem> ConvertDependencies(List<udsp_SURVEY_DependencyAndGroup_Result> dependencies, int? parentId, bool loadEmptyGroup = true)
        {
            // A dependency row belongs to its GroupId, while a group row belongs to its ParentId.
            // Passing null selects the top-level rows. For example, a group row with GroupId 5 and
            // ParentId null is top-level, and a dependency row with GroupId 5 becomes its child.
            var items = dependencies.Where(x => (x.DependencyId.HasValue ? x.GroupId : x.ParentId) == parentId).ToList();
            var dependenciesItem = new List<DependencyItem>();
            items.ForEach(x =>
            {
                if (x.DependencyId.HasValue)
                {
                    // On dependency rows, QuestionId and AnswerId must have values, or .Value
                    // throws InvalidOperationException.
                    var dependency = new Dependency()
                    {
                        Id = x.DependencyId.Value,
                        SurveyQuestionId = x.QuestionId.Value,
                        SurveyAnswerId = x.AnswerId.Value
                    };
                    dependenciesItem.Add(dependency);
                }
                else
                {
                    // Children are built before the emptiness check below, so the check sees the
                    // filtered subtree. GroupId and GroupTypeId must be set on group rows.
                    var group = new DependencyGroup()
                    {
                        Id = x.GroupId.Value,
                        GroupTypeId = x.GroupTypeId.Value,
                        Children = ConvertDependencies(dependencies, x.GroupId.Value, loadEmptyGroup)
                    };

                    // When loadEmptyGroup is false, a group with no children is dropped. Because
                    // child groups are filtered first, a group holding only empty groups is
                    // dropped as well.
                    if (loadEmptyGroup)
                    {
                        dependenciesItem.Add(group);
                    }
                    else
                    {
                        if (group.Children.Count > 0)
                        {
                            dependenciesItem.Add(group);
                        }
                    }
                }
            });
            return dependenciesItem;
        }
    }
}
