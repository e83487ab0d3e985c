-- What SQL Server has built in and the program's SQL uses, as schema objects:
-- ISNULL(value, replacement) and + on text. ISNULL(integer, '') gives 0 for '' like SQL Server's
-- conversion does.
CREATE FUNCTION ISNULL(integer, integer) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';
CREATE FUNCTION ISNULL(integer, text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, CAST(NULLIF(TRIM($2), '''') AS integer), 0)';
CREATE FUNCTION ISNULL(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

-- The stored procedure GET_CUSTOM_CHAR_DETAILS @GenoKey, @Scope, @LoginName: the custom properties
-- (characteristics) for a genealogy; scope 0 = all, 1 = document properties only (object type 0).
CREATE FUNCTION GET_CUSTOM_CHAR_DETAILS(integer, integer, varchar)
RETURNS TABLE (CHAR_ID integer, CHAR_NAME varchar, FIELD_NAME varchar, LOV_TYPE integer, SQL_TEXT varchar,
               DEFAULT_VALUE varchar, DEFAULT_VALUE_INTERNAL varchar, USER_INTERNAL integer, IS_MANDATORY integer,
               IS_LOV integer, DATA_TYPE integer, CHAR_VALUE varchar, LOV_IDS varchar, OBJ_TYPE_ID integer,
               CLASS_ID integer, IS_OBSOLETE integer, CAN_ADD integer, CAN_VIEW integer, FIELD_SIZE integer,
               DECIMAL_SIZE integer)
LANGUAGE sql STABLE AS $$
  SELECT C.CHAR_ID, C.CHAR_NAME, L.FIELD_NAME, C.LOV_TYPE, C.SQL_TEXT,
         C.DEFAULT_VALUE, CAST(NULL AS varchar), 0, C.IS_MANDATORY,
         CASE WHEN C.LOV_TYPE = 0 THEN 0 ELSE 1 END, C.DATA_TYPE, CAST(NULL AS varchar), CAST(NULL AS varchar), L.OBJECT_TYPE,
         C.CLASS_ID, C.IS_OBSOLETE, 1, 1, C.FIELD_SIZE, C.DECIMAL_SIZE
  FROM CUSTOM_CHAR_MSTR C
  INNER JOIN CUSTOM_OBJECT_TYPE_CHAR_LINK L ON L.CHAR_ID = C.CHAR_ID
  WHERE $2 = 0 OR L.OBJECT_TYPE = 0
  ORDER BY C.CHAR_ID
$$;
