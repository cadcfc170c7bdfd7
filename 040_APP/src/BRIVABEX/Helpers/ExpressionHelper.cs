using System;
using System.Collections;
using System.Windows.Forms;

namespace BRIVABEX.Helpers
	{
	public class ExpressionHelper
		{
		public ExpressionHelper()
			{
			}
		// split logical expression like ((salary < 2000) <= (salary >= 1000)) && (dept = 10 | dept >20)
		// likeABC 'Month End*' && [start-cine]='5:1'
		public static string[] SplitLogicalExpression(string expression, string open, string close)
			{
			return SplitLogicalExpression(expression, open, "", close, true);
			}
		public static string[] SplitLogicalExpression(string expression, string start, string open, string close)
			{
			return SplitLogicalExpression(expression, start, open, close, true);
			}

		// split logical expresion the start string's match does not depends open and close but they depended like LIKE..'ABC' 
		public static string[] SplitLogicalExpression(string expression, string start, string open, string close, bool match_start_with_close)
			{
			// assume expression = "[LABOR CODE]=LABOR_MATERIAL && ((COST>=1000)|(SALARY<=2000))"

			// if open bracket is not specified, assumed it same as start. This option is used
			// when certain operator such as LIKE ... does not like open and close to enclose
			// its string - for example: "[LABOR CODE]=LABOR_MATERIAL && likeABC '*Month End 1*'|SALARY<=2000"
			if(expression.Length <= 0)
				return null;
			try
				{
				string upperExpression = expression.ToUpper();
				start = start.ToUpper();
				open = open.ToUpper();
				close = close.ToUpper();

				if(open.Length <= 0)
					open = start;

				ArrayList results=new ArrayList();
				string segment="";
				int j=0;
				int i=0;
				int next_index=0;
				int len=0;
				do
					{
					i = upperExpression.IndexOf(start,i);
				
					int openindex=0,closeindex=0;
					if(match_start_with_close)
						{
						openindex = i + start.Length;
						closeindex = openindex + open.Length;
						}
					else
						{
						openindex = i + start.Length;
						if(openindex < expression.Length)
							{
							openindex = upperExpression.IndexOf(open,openindex);
							openindex += open.Length;
							closeindex = openindex;
							}
						else
							openindex = -1;
						}
					if((i < 0) || (openindex < 0))
						{ // there is no more blake found, just leave it the rest as constants
						if(results.Count < 1)
							{
							results.Add("-" + expression); // the rest of expression is constant
							next_index= expression.Length-1;
							}
						break;
						}
					if(results.Count > 0)
						{
						if(next_index + 1 < i)
							{
							j = i - next_index-1;
							segment = expression.Substring(next_index + 1, j);
							}
						else
							{
							segment = "";
							}
						}
					else
						{
						if(i > 0)
							{
							segment = expression.Substring(0, i);
							}
						else
							{
							segment = "";
							}
						}
					while(true)// to emurate the complex exprssion like ((A=6)|((B>7) && (C=10)))
						{
						closeindex = upperExpression.IndexOf(close,closeindex);
						if(closeindex < 0)
							throw new Exception("Invalid Expression");
				
					
						openindex = upperExpression.IndexOf(open,openindex);
						if(openindex < 0 || openindex >= closeindex)
							break;
						openindex++;
						closeindex++;
						
						}
				
					if(segment.Length > 0)
						{
						results.Add("-" + segment);
						}
					next_index = closeindex + close.Length-1;
					len = next_index - i + 1;
					segment = expression.Substring(i, len);
				
					results.Add("+" + segment);
					i = next_index + 1;
					}
				while(next_index < expression.Length - 1);

				if(next_index + 1 < expression.Length)
					{ // we have lost part of expressiom
						segment = expression.Substring(next_index+1) ;
						results.Add("-" + segment); // the rest of expression is constant
					}
				if(results.Count > 0)
					{
					return (string[])results.ToArray(System.Type.GetType("System.String"));
						
					}
				return null;
				}
			catch
				{
				throw new Exception("Invalid Expression");
				}
			}
	

		public static bool EvaluateComplexLogicalExpression(string expression)
			{
			string simpleExpression="";
			
			bool val=false;
			try
			{
				string[] outstring = SplitLogicalExpression(expression,"(","",")");
				if(outstring == null)
					throw new Exception("");
				foreach(string s in outstring)
				{
				if(s[0] == '-')
					simpleExpression += s.Substring(1);
				if(s[0] == '+')
					{
					if(EvaluateComplexLogicalExpression(s.Substring(2,s.Length-3)))
						simpleExpression += "1";
					else
						simpleExpression += "0";
					}
				}
				val = EvaluateSimpleLogicalExpression(simpleExpression);
			}
			catch
			{
				throw new Exception("Invalid Expression");
			}
			return val;

			}

		public static bool EvaluateSimpleLogicalExpression(string expression)
			{
			// this function assume there is no bracket inside the given expression
			// the logical argument is only contains 0 and 1 strings
			// the operators include only && (and) || (or) ! (not)
			bool result=false;
			bool and=false,or=false;
			bool shift=false,nevershift=false;
			bool ok=false;
			
			try
				{

				int max_index=expression.Length;
				for(int index=0; index< max_index; index++)
					{
					char c = expression[index];
					char nc=' '; // next char
					if(index < max_index-1)
						nc = expression[index+1];
				
					if(c == '!') // shift operator
						{
						shift = !shift;
						}
					else if(c == '&') // and operator
						{
						if(!ok)
							throw new Exception("");
						if(nc != '&')
							throw new Exception("");
						and = true;
						or = false;
						ok = false;
						shift = false;
						nevershift = false;
						index++;
						}
					else if(c == '|') // or operator
						{
						if(!ok)
							throw new Exception("");
						if(nc == '|')
							index++;
						or = true;
						and = false;
						ok = false;
						shift = false;
						nevershift = false;
						}
					else if((c == '0') || (c == '1')) // parameter
						{
						ok = true;
						nevershift = false;
						if(c == '1')
							nevershift = true;
						if(shift)
							nevershift = !nevershift;

						if(and)
							{ // and operator
							result = result & nevershift;
							}
						else if(or)
							{
							result = result | nevershift;
							}
						else
							result = nevershift;
						and = false;
						or = false;
						shift= false;
						}
					}
				if(and | or )
				{
					throw new Exception("");
				}
			
				}
			catch
				{
				throw new Exception("Invalid Expression");
				}

			return result;
			}
	
	

		}
	}
