-- insertNAVXML(@requestid, @szamla_id, @dtu, @operation, @result, @XMLstring, @Direction):
-- run by tds_stub.py for an RPC call of that name. Stores one row in navxml.

INSERT INTO navxml (requestid, szamla_id, dtu, operation, result, xmlstring, direction)
VALUES (@requestid, @szamla_id, @dtu, @operation, @result, @XMLstring, @Direction);
