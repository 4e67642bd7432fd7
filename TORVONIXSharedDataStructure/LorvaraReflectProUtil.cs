using System;
using System.Linq.Expressions;

namespace TORVONIXShared
{
    public static class LorvaraReflectProUtil
    {
        /// <summary>
        /// The name of the member the lambda reads, e.g. s => s.SpanLength1 gives "SpanLength1";
        /// the boxing Convert of a value-type member is unwrapped, and a nested path gives its last
        /// member.
        /// </summary>
        public static string GetProName<T>(Expression<Func<T, object>> e)
        {
            Expression body = e.Body;
            while (body is UnaryExpression)
                body = ((UnaryExpression)body).Operand;
            MemberExpression member = body as MemberExpression;
            if (member == null)
                throw new ArgumentException("Expression does not read a member: " + e);
            return member.Member.Name;
        }
    }
}
